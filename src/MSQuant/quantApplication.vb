' Keeps three groups of settings (general options, misc settings and correlation settings) in XML
' files beside the executable, keeps the quantitation definitions in a SOAP-serialized file, and
' builds tab-separated peptide export tables. Each settings group follows the same path. A load
' method fills the group's struct with defaults and calls optionsFileLoad, which parses the file,
' or built-in default XML when there is no file, into a DOM and namespace manager held in fields.
' The extract helpers then overwrite each field present in that DOM. The matching Persist method
' writes every field back into that same DOM and saves it, so a group's load must run before its
' Persist or new* method. For export, PeptideTableWithHeader stacks a calibration header, an
' optional mode line, the protein line and the column headers, then appends one row per peptide
' from NakedPeptideTable.
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Xml
Imports massSpectrometryBase
Imports massSpectrometryBase.QuantitationModes

Namespace MSQuant
''' <summary>
''' Each settings group is held three ways: a struct with the live values, the XmlDocument it was
''' read from, and that document's namespace manager, so a Persist method can rewrite single
''' elements in place and keep the rest of the file.
''' </summary>
Public Class quantApplication
    ' Persistence of misc. app-wide settings
    Private mMiscSettingsStructure2 As miscSettingsStructure2
    Private mMiscSettingsNsManager As XmlNamespaceManager
    ''' <summary>
    ''' Set by optionsFileLoad inside loadMiscSettings; PersistMiscSettings writes into it, so it is
    ''' Nothing until loadMiscSettings has run.
    ''' </summary>
    Private mMiscSettingsDOM As XmlDocument
    ''' <summary>
    ''' Built by MSQFullPath, so it always lies in the application folder; PersistMiscSettings saves
    ''' to it.
    ''' </summary>
    Private mMiscOptionsFileName_FullPath As String

    ' Persistence of options
    Private mOptions As OptionsStruct2
    Private mOptionsNsManager As XmlNamespaceManager
    ''' <summary>
    ''' Filled by loadOptions and reused by PersistOptionsSettings, which both newOptions and
    ''' loadOptions call.
    ''' </summary>
    Private mOptionsDOM As XmlDocument
    Private mMSQOptionsFileName_FullPath As String

    ' Persistence of mascot correlation settings
    Private mCorrSettings As correlationSettingsStructure
    Private mCorrelationSettingsNsManager As XmlNamespaceManager
    ''' <summary>
    ''' Filled by loadCorrSettings; PersistCorrSettings and newCorrelationSettings need it.
    ''' </summary>
    Private mCorrelationSettingsDOM As XmlDocument
    Private mCorrelationSettingsFileName_FullPath As String

    ' Persistence of quantitation definitions
    Private mQuantitationModes As New QuantitationModes()
    Private mQuantitationDefinitionsFileName As String

    ''' <summary>
    ''' Produces three CRLF-ended lines: a title, then "A:" and "B:" each followed by a tab and the
    ''' number in default Double formatting, e.g. slope 1.5 and offset -0.2 give "A:&lt;tab&gt;1.5"
    ''' and "B:&lt;tab&gt;-0.2".
    ''' </summary>
    Public Shared Function FormatAppHeader(ByVal aSlope As Double, ByVal anOffset As Double) As String
        Dim toReturn As String = "Calibration constants," & vbCrLf & "A: " & vbTab & aSlope & vbCrLf & "B: " & vbTab & anOffset & vbCrLf
        Return toReturn
    End Function

    ''' <summary>
    ''' Returns the given text, a blank line, then one header line. The four leading tabs skip the
    ''' four protein columns (accession, mass, "Da", name) that start each row, so "Sequence" sits
    ''' in column five above the peptide sequence. The 39 titles follow the exact order in which
    ''' NakedPeptideTable appends the row values.
    ''' </summary>
    Public Shared Function peptideTableHeaders(ByVal anExportHeader As String) As String
        Dim leadingTabs As String = vbTab & vbTab & vbTab & vbTab
        Dim toReturn As String = "" & anExportHeader & vbCrLf & vbCrLf & leadingTabs & "Sequence" & vbTab & "MCR (Mass charge ratio)" & vbTab & "Measured mass" & vbTab & "Charge" & vbTab & "score" & vbTab & "I w.t." & vbTab & "XIC WT [Da*secs]" & vbTab & "ratio" & vbTab & "st.dev." & vbTab & "LC centroid [secs]" & vbTab & "LC peak width [secs]" & vbTab & "LC, MS/MS event [secs]" & vbTab & "LC peak detection centroid [secs]" & vbTab & "LC max time [secs]" & vbTab & "LC max intensity [sumCounts]" & vbTab & "MascotCalculatedMass [Da]" & vbTab & "calibratedMeasuredMCR [Da]" & vbTab & "calibratedMeasuredMass [Da]" & vbTab & "neutralMScentroidForLCMax [Da]" & vbTab & "Bad peak" & vbTab & "Bad peak text" & vbTab & "High ratio" & vbTab & "High st.dev." & vbTab & "Ratios correlation" & vbTab & "Peptide rank" & vbTab & "Peptide delta score" & vbTab & "Result file" & vbTab & "Modifications" & vbTab & "Mascot protein hit number" & vbTab & "Isotope intensity" & vbTab & "Higher isotope intensity" & vbTab & "Raw file path" & vbTab & "Naked seq" & vbTab & "Max WT for checked" & vbTab & "Peptide mass, no mods" & vbTab & "Sequence with mods" & vbTab & "Uncalibrated MS centroid MCR [Da]" & vbTab & "Checked" & vbTab & "Calibrated MS Centroid Mass" & vbTab & vbCrLf
        Return toReturn
    End Function

    ''' <summary>
    ''' Builds only the data rows for one protein, one CRLF-ended line per passing peptide in the
    ''' order of aProt.pepts, with no header. The StringBuilder's 24000 is only a starting capacity
    ''' and grows as needed; an empty peptide list returns an empty string.
    ''' </summary>
    Public Shared Function NakedPeptideTable(ByRef aProt As MolecularSharedStructures.ProteinHitStructure, ByVal aOnlyIncludeQuantified As Boolean, ByRef anApp As quantApplication) As String

        ' Computed once and reused for every row whose peptide has no imported accession.
        Dim protString As String = proteinString(aProt)
        Dim aResultFilePath As String = aProt.resultFilePath
        Dim HitNumber As Integer = aProt.hitNumber

        Dim toReturn As New System.Text.StringBuilder(24000)

        ' The modes object is needed by formatMods to render the Modifications column.
        Dim quantModes As QuantitationModes = anApp.getQuantitationModesObject

        Dim thePept As MolecularSharedStructures.PeptideHitStructure
        For Each thePept In aProt.pepts

            ' With aOnlyIncludeQuantified False every peptide passes. Otherwise a peptide needs a
            ' ratio above 1e-8 and useForQuantitation set, e.g. ratio 0.5 with the flag set
            ' passes, while ratio 0 fails. VB's Or and And evaluate both sides.
            If (Not aOnlyIncludeQuantified) Or (thePept.stableIsotopeRatio > 1.0E-08 And thePept.useForQuantitation) Then

                Dim aProtAcc As String = aProt.accNum
                ' A peptide with an imported accession prints it in place of the protein's; the
                ' protein's later peptides print the protein again.
                Dim peptProtString As String = protString
                ' The replacement prefix ends in a tab and leaves the name column empty, so with
                ' the tab added before the sequence the row is accession, "0.0", "Da", empty,
                ' sequence, and the columns stay aligned with the headers.
                If thePept.importedAcc <> "" Then
                    aProtAcc = thePept.importedAcc
                    peptProtString = aProtAcc & vbTab & "0.0" & vbTab & "Da" & vbTab
                End If

                toReturn.Append(peptProtString)

                ' This leading tab closes the protein name column of the prefix, which itself has
                ' no trailing tab in the normal case.
                toReturn.Append(vbTab & thePept.AASequence & vbTab)
                toReturn.Append(thePept.measuredMZ & vbTab)
                toReturn.Append(thePept.measuredMW & vbTab)
                toReturn.Append(thePept.charge & vbTab)
                toReturn.Append(thePept.MascotScore.ToString & vbTab)
                toReturn.Append(thePept.totalLCSignalWT & vbTab)
                toReturn.Append(thePept.totalLCPeakAreaWT & vbTab)
                toReturn.Append(thePept.stableIsotopeRatio & vbTab)
                toReturn.Append(thePept.stableIsotopeRatioStDev & vbTab)
                toReturn.Append(thePept.retentionTimeCentroid & vbTab)
                toReturn.Append(thePept.estimatedLCPeakWidth & vbTab)
                ' The MS/MS time is held in minutes and the header is in seconds, so 12.5 minutes
                ' prints as 750.
                toReturn.Append(thePept.MSMSretentionTimeMinutes * 60 & vbTab)
                toReturn.Append(thePept.LCpeakDetectionTimeCentroidSeconds & vbTab)
                toReturn.Append(thePept.LCMaxTimeSeconds & vbTab)
                toReturn.Append(thePept.LCMaxIntensity & vbTab)
                toReturn.Append(thePept.MascotCalculatedMW & vbTab)
                toReturn.Append(thePept.calibratedMeasuredMZ & vbTab)
                toReturn.Append(thePept.calibratedMeasuredMass & vbTab)
                toReturn.Append(thePept.neutralMScentroidForLCMax & vbTab)
                ' Trace.Assert reports a failure without throwing, so the row is still written,
                ' and a Nothing reason concatenates as an empty cell.
                System.Diagnostics.Trace.Assert(Not (thePept.badPeakReason Is Nothing), "FENRENOR ASSERT. thePept.badPeakReason is Nothing....")
                ' The "Bad peak" column is the inverse of goodMSpeak.
                Dim badPeakText As String = "TRUE"
                If thePept.goodMSpeak Then
                    badPeakText = "FALSE"
                End If
                toReturn.Append(badPeakText & vbTab)
                toReturn.Append(thePept.badPeakReason & vbTab)
                toReturn.Append(thePept.stableEvenHigherIsotopeRatio & vbTab)
                toReturn.Append(thePept.stableEvenHigherIsotopeRatioStDev & vbTab)
                toReturn.Append(thePept.ratiosCorrelation & vbTab)
                toReturn.Append(thePept.rank & vbTab)
                toReturn.Append(thePept.firstDeltaScore & vbTab)
                toReturn.Append(aResultFilePath & vbTab)
                toReturn.Append(MascotResultParser.formatMods(thePept, quantModes) & vbTab)
                toReturn.Append(HitNumber & vbTab)
                toReturn.Append(thePept.totalLCSignalStableIsotope & vbTab)
                toReturn.Append(thePept.totalLCSignalEvenHigherStableIsotope & vbTab)
                toReturn.Append(thePept.rawFileFullPath & vbTab)
                ' Three sequence fields go into a single cell, each followed by " *** ".
                toReturn.Append(thePept.secSequence & " *** " & thePept.seq1 & " *** " & thePept.seq2 & " *** " & vbTab)
                toReturn.Append(thePept.usedForQuantitation_maxWTintensity & vbTab)
                toReturn.Append(thePept.calculatedMassNoMods & vbTab)
                toReturn.Append(thePept.AASequencePlusMods & vbTab)
                toReturn.Append(thePept.uncalibratedMSCentroidMass & vbTab)
                ' The "Checked" column shows whether the peptide is verified, as upper-case TRUE
                ' or FALSE.
                Dim verifiedText As String = "FALSE"
                If thePept.verified Then
                    verifiedText = "TRUE"
                End If
                toReturn.Append(verifiedText & vbTab)
                toReturn.Append(thePept.calibratedMSCentroidMass & vbTab)

                ' Every row, like the header line, ends with a tab before the CRLF.
                toReturn.Append(vbCrLf)

            End If
        Next


        Return toReturn.ToString

    End Function

    ''' <summary>
    ''' Gives accession, mass with two decimals, "Da" and name, tab-separated, with no trailing tab
    ''' or line break; a mass of 12345.678 prints as 12345.68 with the current culture's decimal
    ''' separator.
    ''' </summary>
    Public Shared Function proteinString(ByRef aProt As MolecularSharedStructures.ProteinHitStructure) As String

        Dim toReturn As String = aProt.accNum & vbTab & aProt.MW.ToString("0.00") & vbTab & "Da" & vbTab & aProt.protName

        Return toReturn

    End Function

    ''' <summary>
    ''' Builds the full export for one protein: calibration header, optional mode text plus a blank
    ''' line, protein line, blank line, column headers, then the data rows.
    ''' </summary>
    Public Shared Function PeptideTableWithHeader(ByVal aSlope As Double, ByVal anOffset As Double, ByRef aProt As MolecularSharedStructures.ProteinHitStructure, ByVal aOnlyIncludeQuantified As Boolean, ByVal aQuantModeStr As String, ByRef anApp As quantApplication) As String

        Dim theHeader As String = FormatAppHeader(aSlope, anOffset)

        Dim theQuantModeStr As String
        theQuantModeStr = ""
        ' An empty mode string adds nothing, not even the blank line.
        If aQuantModeStr <> "" Then
            theQuantModeStr = aQuantModeStr & vbCrLf & vbCrLf
        End If

        Dim toReturn As String = theHeader & theQuantModeStr & proteinString(aProt) & vbCrLf

        ' peptideTableHeaders puts its argument in front of the column headers and returns both.
        toReturn = peptideTableHeaders(toReturn)

        ' The rows go straight after the header line, whose last character is the CRLF added by
        ' peptideTableHeaders.
        toReturn += NakedPeptideTable(aProt, aOnlyIncludeQuantified, anApp)

        Return toReturn
    End Function

    ''' <summary>
    ''' Replaces the caller's handler through ByRef. The old one is cleaned up first, a new handler
    ''' is chosen by file type, and the sample number is set before the files are registered. The
    ''' first file in the array becomes current.
    ''' </summary>
    Public Shared Sub createAndInitRawFileObject(ByVal aRawFileType As rawFileModeEnum, ByRef aRawFiles() As fileSpecStruct, ByRef aNewRawFileObject As rawDataFileHandling, ByVal aSampleNumberInRawFile As Integer)

        ' Cleanup runs only on an existing object, so a first call can pass Nothing.
        If aNewRawFileObject IsNot Nothing Then
            aNewRawFileObject.doCleanUp()
        End If

        If aRawFileType = rawFileModeEnum.enumAnalyst Then
            aNewRawFileObject = New massSpectrometryBase.AnalystRawDataFileHandling()
        Else
            If aRawFileType = rawFileModeEnum.enumFinnegan Then
                aNewRawFileObject = New massSpectrometryBase.betterFinneganRawDataFileHandling()
            Else
                System.Diagnostics.Trace.Assert(False, "FENRENOR ASSERT. Unknown raw file type!.")
            End If
        End If

        ' The sample number is set before any file reference is added.
        aNewRawFileObject.setSampleNumberInRawFile(aSampleNumberInRawFile)

        Dim theFile As fileSpecStruct

        ' Add all raw file references to file handling object
        Dim sz As Integer = aRawFiles.Length
        ' An empty array fails this assert and then throws IndexOutOfRangeException at
        ' aRawFiles(0) below; a Nothing array throws at .Length above.
        System.Diagnostics.Trace.Assert(sz > 0, "FENRENOR ASSERT. No raw files!.")
        For i As Integer = 0 To sz - 1
            theFile = aRawFiles(i)
            aNewRawFileObject.AddRawFileRef(theFile)
        Next

        ' Start with index 0 in the raw file
        theFile = aRawFiles(0)
        ' The first array entry, not the last one added, is selected as current, by its tag.
        aNewRawFileObject.newCurrentFile(theFile.tag)

    End Sub

    ''' <summary>
    ''' Sets every field that loadOptions reads and PersistOptionsSettings writes, so any field
    ''' missing from the file keeps these values.
    ''' </summary>
    Public Shared Sub defaultOptions(ByRef anOptions As OptionsStruct2, ByRef aQuantitationModes As QuantitationModes)

        anOptions.scoreA = 33
        anOptions.scoreB = 25
        anOptions.scoreC = 20

        anOptions.dontShowIPI = False
        anOptions.dontShowMosquito = False
        anOptions.dontShowProtWithNoPeptInABC = True
        anOptions.inclBoldRedPepts = True
        anOptions.inclLightRedPepts = True
        anOptions.inclRedPeptsIfCheckedOnly = True
        anOptions.inclBoldBlackPeptsIfChecked = False
        anOptions.inclBoldBlackPepts = False
        anOptions.inclPeptsInParens = False

        anOptions.protDefaultValidation = 60
        anOptions.peptDefaultValidation = 25

        ' The default depends on what aQuantitationModes holds at call time; loadOptions passes
        ' this instance's own modes object, which loadQuantitationDefinitions fills.
        anOptions.quantModeCode = aQuantitationModes.getFirstQuantitationCode() 'quantitation code of arg13c6+arg13c6515n4
        anOptions.rawFileMode = rawFileModeEnum.enumAnalyst
        anOptions.checkSum = 8893

    End Sub

    ''' <summary>
    ''' Returns the folder of the first module of the executing assembly; MSQFullPath places every
    ''' settings file there.
    ''' </summary>
    Public Shared Function appPath() As String

        Dim toReturn As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.GetModules(False)(0).FullyQualifiedName)

        Return toReturn
    End Function

    ''' <summary>
    ''' Fetches the current definitions, swaps in the built-in spec and modification lists, and lets
    ''' FENRENOR_LoadObject return either the file's contents or those built-ins, which it also
    ''' writes to disk when the file is missing. A file on disk therefore replaces the built-in
    ''' lists completely.
    ''' </summary>
    Public Sub loadQuantitationDefinitions(ByVal aFileName As String)

        mQuantitationDefinitionsFileName = MSQFullPath(aFileName)

        System.Diagnostics.Trace.Assert(isFullPathFileName(mQuantitationDefinitionsFileName), "FENRENOR ASSERT. Options file is not a full path name: " & mQuantitationDefinitionsFileName)
        Dim qdef As New MolecularSharedStructures.fullQuantDefinitionsStructure
        Dim qdefHandle As Object
        ' This fills the structure first, so any field other than the two lists replaced next
        ' keeps the modes object's current value in the default.
        mQuantitationModes.getFullQuantDefinitions(qdef)
        defaultQuantitationSpecificationSettings(qdef.quantSpecList, qdef.quantModList)
        qdefHandle = qdef
        ' The expected minimum of 10 bytes is checked against the file length. The Object returned
        ' is converted back to the definitions type, so a file holding another type throws here,
        ' as does any deserialization error; this method catches nothing.
        qdef = FENRENOR_LoadObject(mQuantitationDefinitionsFileName, qdefHandle, 10)
        mQuantitationModes.setFullQuantDefinitions(qdef)


    End Sub

    ''' <summary>
    ''' True when the path has a directory part: "a.xml" gives "" and so False, and "C:\x\a.xml"
    ''' gives "C:\x" and so True. A root such as "C:\" gives Nothing, which VB's string comparison
    ''' treats as equal to "", so it yields False.
    ''' </summary>
    Private Shared Function isFullPathFileName(ByVal aFileName As String) As Boolean

        Dim dirPart As String = System.IO.Path.GetDirectoryName(aFileName)
        Dim toReturn As Boolean = dirPart <> ""
        Return toReturn

    End Function

    ''' <summary>
    ''' Always puts the name under the application folder with a backslash, whatever the name holds,
    ''' e.g. "C:\MSQ" and "opts.xml" give "C:\MSQ\opts.xml".
    ''' </summary>
    Private Shared Function MSQFullPath(ByVal aFileName As String) As String

        Dim sep As String = "\"

        Dim toReturn As String = appPath() & sep & aFileName
        Return toReturn

    End Function

    ''' <summary>
    ''' Defaults come first so fields absent from the file keep them; values found in the file then
    ''' overwrite them one by one. The result is handed out through anOutOptions, and the DOM stays
    ''' in mOptionsDOM for later saves.
    ''' </summary>
    Public Sub loadOptions(ByVal aFileName As String, ByRef anOutOptions As OptionsStruct2)
        Dim useDefaultValues As Boolean

        mMSQOptionsFileName_FullPath = MSQFullPath(aFileName)

        System.Diagnostics.Trace.Assert(isFullPathFileName(mMSQOptionsFileName_FullPath), "FENRENOR ASSERT. Options file is not a full path name: " & mMSQOptionsFileName_FullPath)

        defaultOptions(mOptions, MyClass.getQuantitationModesObject)

        useDefaultValues = True
        ' When no file exists this envelope is parsed instead; its struct element is empty, so the
        ' scoreA check below finds nothing and the defaults are written out as a new file.
        Dim anInDefaultXML As String = "<SOAP-ENV:Envelope   " & vbCrLf & "    xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""                " & vbCrLf & "    xmlns:xsd=""http://www.w3.org/2001/XMLSchema""                         " & vbCrLf & "    xmlns:SOAP-ENC=""http://schemas.xmlsoap.org/soap/encoding/""           " & vbCrLf & "    xmlns:SOAP-ENV=""http://schemas.xmlsoap.org/soap/envelope/""           " & vbCrLf & "    xmlns:clr=""http://schemas.microsoft.com/soap/encoding/clr/1.0""       " & vbCrLf & "    SOAP-ENV:encodingStyle=""http://schemas.xmlsoap.org/soap/encoding/"">  " & vbCrLf & "  <SOAP-ENV:Body>                                                        " & vbCrLf & "    <a1:MascotParserOptionsStruct2 id=""ref-1""                                 " & vbCrLf & "        xmlns:a1=""http://schemas.microsoft.com/clr/assem/Mascot%20Parser%2C%20Version%3D1.0.1440.24757%2C%20Culture%3Dneutral%2C%20PublicKeyToken%3Dnull"">  " & vbCrLf & "                                  " & vbCrLf & "    </a1:MascotParserOptionsStruct2>   " & vbCrLf & "  </SOAP-ENV:Body>                " & vbCrLf & "</SOAP-ENV:Envelope>              " & vbCrLf
        ' Must equal the xmlns:a1 value in the XML above and in saved files, since optionsFileLoad
        ' binds prefix a1 to it and the XPath a1:MascotParserOptionsStruct2 only matches in that
        ' namespace.
        Dim anInNamespaceSpecificationForStructure As String = "http://schemas.microsoft.com/clr/assem/Mascot%20Parser%2C%20Version%3D1.0.1440.24757%2C%20Culture%3Dneutral%2C%20PublicKeyToken%3Dnull"


        Try
            Dim structureNode As XmlNode
            ' Files of 1200 bytes or less trip the size assert in optionsFileLoad.
            structureNode = optionsFileLoad(mMSQOptionsFileName_FullPath, "MascotParserOptionsStruct2", 1200, anInDefaultXML, anInNamespaceSpecificationForStructure, mOptionsDOM, mOptionsNsManager)
            ' scoreA is the marker for a populated file; if it is missing, the file is rewritten
            ' with all fields after loading. A Nothing structureNode throws here and lands in the
            ' Catch.
            useDefaultValues = (structureNode.SelectSingleNode("scoreA", mOptionsNsManager) Is Nothing)
            extractIntegerFromXmlNode(structureNode, mOptionsNsManager, "scoreA", mOptions.scoreA)
            extractIntegerFromXmlNode(structureNode, mOptionsNsManager, "scoreB", mOptions.scoreB)
            extractIntegerFromXmlNode(structureNode, mOptionsNsManager, "scoreC", mOptions.scoreC)

            extractBooleanFromXmlNode(structureNode, mOptionsNsManager, "dontShowIPI", mOptions.dontShowIPI)
            extractBooleanFromXmlNode(structureNode, mOptionsNsManager, "dontShowMosquito", mOptions.dontShowMosquito)
            extractBooleanFromXmlNode(structureNode, mOptionsNsManager, "dontShowProtWithNoPeptInABC", mOptions.dontShowProtWithNoPeptInABC)

            extractBooleanFromXmlNode(structureNode, mOptionsNsManager, "inclBoldRedPepts", mOptions.inclBoldRedPepts)
            extractBooleanFromXmlNode(structureNode, mOptionsNsManager, "inclLightRedPepts", mOptions.inclLightRedPepts)
            extractBooleanFromXmlNode(structureNode, mOptionsNsManager, "inclRedPeptsIfCheckedOnly", mOptions.inclRedPeptsIfCheckedOnly)
            extractBooleanFromXmlNode(structureNode, mOptionsNsManager, "inclBoldBlackPeptsIfChecked", mOptions.inclBoldBlackPeptsIfChecked)
            extractBooleanFromXmlNode(structureNode, mOptionsNsManager, "inclBoldBlackPepts", mOptions.inclBoldBlackPepts)
            extractBooleanFromXmlNode(structureNode, mOptionsNsManager, "inclPeptsInParens", mOptions.inclPeptsInParens)

            extractIntegerFromXmlNode(structureNode, mOptionsNsManager, "protDefaultValidation", mOptions.protDefaultValidation)
            extractIntegerFromXmlNode(structureNode, mOptionsNsManager, "peptDefaultValidation", mOptions.peptDefaultValidation)
            ' The code is taken as stored, with no check against the codes the modes object knows.
            extractIntegerFromXmlNode(structureNode, mOptionsNsManager, "quantModeCode", mOptions.quantModeCode)

            extractIntegerFromXmlNode(structureNode, mOptionsNsManager, "checkSum", mOptions.checkSum)

            ' If the element is missing, this start value maps to the first case; a stored string
            ' matching neither case leaves the value from defaultOptions.
            Dim rawFileMode As String = "enumAnalyst"
            extractStringFromXmlNode(structureNode, mOptionsNsManager, "rawFileMode", rawFileMode)
            Select Case rawFileMode
                Case "enumAnalyst"
                    mOptions.rawFileMode = rawFileModeEnum.enumAnalyst
                Case "enumFinnegan"
                    mOptions.rawFileMode = rawFileModeEnum.enumFinnegan
            End Select
        Catch ex As Exception
            MsgBox("Could load settings from options file " & mMSQOptionsFileName_FullPath & ". Using default values instead." & vbCrLf & vbCrLf & "Some details, exception: " & ex.Message & "..........")
            ' Rebuilds mOptionsDOM from the default XML when no file named xyz921.xml exists
            ' relative to the current directory, so PersistOptionsSettings has a DOM to write
            ' into. mOptions keeps the defaults plus any values extracted before the exception.
            optionsFileLoad("xyz921.xml", "MascotParserOptionsStruct2", 1200, anInDefaultXML, anInNamespaceSpecificationForStructure, mOptionsDOM, mOptionsNsManager)
            useDefaultValues = True
        End Try

        ' A file that already held scoreA is not rewritten here, so fields it lacks stay absent on
        ' disk until the next persist.
        If useDefaultValues Then
            PersistOptionsSettings()
        End If

        anOutOptions = mOptions

    End Sub

    ''' <summary>
    ''' Needs loadOptions to have run first, because PersistOptionsSettings writes into mOptionsDOM
    ''' and saves to the path loadOptions set.
    ''' </summary>
    Public Sub newOptions(ByRef anInNewSettings As OptionsStruct2)

        mOptions = anInNewSettings

        PersistOptionsSettings()

    End Sub

    ''' <summary>
    ''' Writes each field as an element under the struct node, replacing any existing one, then
    ''' saves the whole DOM over the file. Booleans become "True"/"False", which CBool in
    ''' loadOptions reads back.
    ''' </summary>
    Public Sub PersistOptionsSettings()

        Dim xPathSpec As String = construct_xPathSpec("MascotParserOptionsStruct2")

        insertOrOverwriteSetting(mOptionsDOM, mOptionsNsManager, xPathSpec, mOptions.scoreA.ToString, "scoreA")
        insertOrOverwriteSetting(mOptionsDOM, mOptionsNsManager, xPathSpec, mOptions.scoreB.ToString, "scoreB")
        insertOrOverwriteSetting(mOptionsDOM, mOptionsNsManager, xPathSpec, mOptions.scoreC.ToString, "scoreC")

        insertOrOverwriteSetting(mOptionsDOM, mOptionsNsManager, xPathSpec, mOptions.dontShowIPI.ToString, "dontShowIPI")
        insertOrOverwriteSetting(mOptionsDOM, mOptionsNsManager, xPathSpec, mOptions.dontShowMosquito.ToString, "dontShowMosquito")
        insertOrOverwriteSetting(mOptionsDOM, mOptionsNsManager, xPathSpec, mOptions.dontShowProtWithNoPeptInABC.ToString, "dontShowProtWithNoPeptInABC")

        insertOrOverwriteSetting(mOptionsDOM, mOptionsNsManager, xPathSpec, mOptions.inclBoldRedPepts.ToString, "inclBoldRedPepts")
        insertOrOverwriteSetting(mOptionsDOM, mOptionsNsManager, xPathSpec, mOptions.inclLightRedPepts.ToString, "inclLightRedPepts")
        insertOrOverwriteSetting(mOptionsDOM, mOptionsNsManager, xPathSpec, mOptions.inclRedPeptsIfCheckedOnly.ToString, "inclRedPeptsIfCheckedOnly")
        insertOrOverwriteSetting(mOptionsDOM, mOptionsNsManager, xPathSpec, mOptions.inclBoldBlackPeptsIfChecked.ToString, "inclBoldBlackPeptsIfChecked")
        insertOrOverwriteSetting(mOptionsDOM, mOptionsNsManager, xPathSpec, mOptions.inclBoldBlackPepts.ToString, "inclBoldBlackPepts")
        insertOrOverwriteSetting(mOptionsDOM, mOptionsNsManager, xPathSpec, mOptions.inclPeptsInParens.ToString, "inclPeptsInParens")

        insertOrOverwriteSetting(mOptionsDOM, mOptionsNsManager, xPathSpec, mOptions.protDefaultValidation.ToString, "protDefaultValidation")
        insertOrOverwriteSetting(mOptionsDOM, mOptionsNsManager, xPathSpec, mOptions.peptDefaultValidation.ToString, "peptDefaultValidation")
        insertOrOverwriteSetting(mOptionsDOM, mOptionsNsManager, xPathSpec, mOptions.quantModeCode.ToString, "quantModeCode")
        insertOrOverwriteSetting(mOptionsDOM, mOptionsNsManager, xPathSpec, mOptions.checkSum.ToString, "checkSum")

        Dim rawFileMode As String
        ' These strings must match the cases in loadOptions for the mode to round-trip.
        Select Case mOptions.rawFileMode
            Case rawFileModeEnum.enumAnalyst
                rawFileMode = "enumAnalyst"
            Case rawFileModeEnum.enumFinnegan
                rawFileMode = "enumFinnegan"
            Case Else
                System.Diagnostics.Trace.Assert(False, "FENRENOR ASSERT. Select Case never fall-through")
        End Select
        insertOrOverwriteSetting(mOptionsDOM, mOptionsNsManager, xPathSpec, rawFileMode, "rawFileMode")

        System.Diagnostics.Trace.Assert(isFullPathFileName(mMSQOptionsFileName_FullPath), "FENRENOR ASSERT. Options file is not a full path name: " & mMSQOptionsFileName_FullPath)

        ' Elements in the DOM that no field maps to are saved unchanged.
        mOptionsDOM.Save(mMSQOptionsFileName_FullPath)

    End Sub

    ''' <summary>
    ''' SOAP-serializes the object graph; FileMode.Create replaces an existing file or creates a new
    ''' one, and the object must be serializable for Serialize to succeed.
    ''' </summary>
    Public Sub FENRENOR_PersistObject(ByVal aFullPathFileName As String, ByVal anObject As Object)
        Dim fs As New FileStream(aFullPathFileName, FileMode.Create)
        Dim soapFormatter As SoapFormatter = New SoapFormatter(Nothing, New StreamingContext(StreamingContextStates.File))
        soapFormatter.Serialize(fs, anObject)
        fs.Close()
    End Sub

    ''' <summary>
    ''' If the file exists, returns what it deserializes to; otherwise writes aDefault to that path
    ''' and returns aDefault, so the next call reads the file back.
    ''' </summary>
    Public Function FENRENOR_LoadObject(ByVal aFullPathFileName As String, ByRef aDefault As Object, ByVal aExpectedMinimumFileSize As Integer) As Object
        System.Diagnostics.Trace.Assert(aFullPathFileName.Length > 0, "FENRENOR ASSERT. aFileName.Length > 0.")

        Dim toReturn As Object
        toReturn = aDefault
        Dim fileName As String = aFullPathFileName

        If System.IO.File.Exists(fileName) Then

            'Open the file and read values from it.
            Dim TheStream As New FileStream(fileName, FileMode.Open)
            ' Check for incorrectly sized options files
            Dim fileLen As Long
            fileLen = TheStream.Length
            ' Only a file longer than the given minimum passes, e.g. with 10 an 8-byte file fails;
            ' the assert only reports, and deserialization is still attempted.
            System.Diagnostics.Trace.Assert(fileLen > aExpectedMinimumFileSize, "FENRENOR ASSERT. fileLen > " & aExpectedMinimumFileSize & ". File for options seems to be bad - delete it and restart the program.....")

            ' Deserialize the object from the file and
            ' assign the reference to the local variable.
            Dim theFormatter As SoapFormatter = New SoapFormatter(Nothing, New StreamingContext(StreamingContextStates.File))
            ' The Finally closes the stream even when Deserialize throws, and the exception then
            ' propagates to the caller.
            Try
                toReturn = theFormatter.Deserialize(TheStream)
            Finally
                TheStream.Close()
            End Try

        Else
            FENRENOR_PersistObject(fileName, aDefault)
        End If

        Return toReturn
    End Function

    ''' <summary>
    ''' Works like loadOptions but reads and writes only absoluteMassWindowForXIC, and persists
    ''' inside the Try, so a failed save is reported by the Catch's message box. There is no out
    ''' parameter; getMiscSettings returns the result.
    ''' </summary>
    Public Sub loadMiscSettings(ByVal aFileName As String)

        mMiscOptionsFileName_FullPath = MSQFullPath(aFileName)

        System.Diagnostics.Trace.Assert(isFullPathFileName(mMiscOptionsFileName_FullPath), "FENRENOR ASSERT. Options file is not a full path name: " & mMiscOptionsFileName_FullPath)

        defaultMiscSettings(mMiscSettingsStructure2)

        Dim anInDefaultXML As String = "<SOAP-ENV:Envelope   " & vbCrLf & "    xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""                " & vbCrLf & "    xmlns:xsd=""http://www.w3.org/2001/XMLSchema""                         " & vbCrLf & "    xmlns:SOAP-ENC=""http://schemas.xmlsoap.org/soap/encoding/""           " & vbCrLf & "    xmlns:SOAP-ENV=""http://schemas.xmlsoap.org/soap/envelope/""           " & vbCrLf & "    xmlns:clr=""http://schemas.microsoft.com/soap/encoding/clr/1.0""       " & vbCrLf & "    SOAP-ENV:encodingStyle=""http://schemas.xmlsoap.org/soap/encoding/"">  " & vbCrLf & "  <SOAP-ENV:Body>                                                        " & vbCrLf & "    <a1:miscSettingsStructure id=""ref-1""                                 " & vbCrLf & "        xmlns:a1=""http://schemas.microsoft.com/clr/nsassem/massSpectrometryBase/Mascot%20Parser%2C%20Version%3D1.0.1419.18653%2C%20Culture%3Dneutral%2C%20PublicKeyToken%3Dnull"">  " & vbCrLf & "                                  " & vbCrLf & "    </a1:miscSettingsStructure>   " & vbCrLf & "  </SOAP-ENV:Body>                " & vbCrLf & "</SOAP-ENV:Envelope>              " & vbCrLf
        Dim anInNamespaceSpecificationForStructure As String = "http://schemas.microsoft.com/clr/nsassem/massSpectrometryBase/Mascot%20Parser%2C%20Version%3D1.0.1419.18653%2C%20Culture%3Dneutral%2C%20PublicKeyToken%3Dnull"

        Try
            Dim structureNode As XmlNode
            ' Files of 600 bytes or less trip the size assert.
            structureNode = optionsFileLoad(mMiscOptionsFileName_FullPath, "miscSettingsStructure", 600, anInDefaultXML, anInNamespaceSpecificationForStructure, mMiscSettingsDOM, mMiscSettingsNsManager)

            Dim useDefaultValues As Boolean
            ' An empty struct element, as in the default XML, makes this True, so the defaults get
            ' written as a new file.
            useDefaultValues = (structureNode.SelectSingleNode("absoluteMassWindowForXIC", mMiscSettingsNsManager) Is Nothing)
            extractDoubleFromXmlNode(structureNode, mMiscSettingsNsManager, "absoluteMassWindowForXIC", mMiscSettingsStructure2.absoluteMassWindowForXIC)

            If useDefaultValues Then
                PersistMiscSettings()
            End If
        Catch ex As Exception
            MsgBox("Could load settings from options file " & mMiscOptionsFileName_FullPath & ". Using default values instead." & vbCrLf & vbCrLf & "Some details, exception: " & ex.Message & "..........")
            ' Same rebuild as in loadOptions, so that PersistMiscSettings has a misc settings DOM
            ' to write into.
            optionsFileLoad("xyz921.xml", "miscSettingsStructure", 600, anInDefaultXML, anInNamespaceSpecificationForStructure, mMiscSettingsDOM, mMiscSettingsNsManager)
        End Try

    End Sub

    ''' <summary>
    ''' Writes absoluteMassWindowForXIC with Double.ToString, which uses the current culture, as
    ''' does CDbl when it is read back.
    ''' </summary>
    Public Sub PersistMiscSettings()

        Dim xPathSpec As String = construct_xPathSpec("miscSettingsStructure")

        insertOrOverwriteSetting(mMiscSettingsDOM, mMiscSettingsNsManager, xPathSpec, mMiscSettingsStructure2.absoluteMassWindowForXIC.ToString, "absoluteMassWindowForXIC")

        System.Diagnostics.Trace.Assert(isFullPathFileName(mMiscOptionsFileName_FullPath), "FENRENOR ASSERT. Options file is not a full path name: " & mMiscOptionsFileName_FullPath)

        mMiscSettingsDOM.Save(mMiscOptionsFileName_FullPath)
    End Sub

    Public Function getMiscSettings() As miscSettingsStructure2

        Return mMiscSettingsStructure2

    End Function

    ''' <summary>
    ''' Finds the struct node, then the child with the field name, and writes a new element holding
    ''' only the value in its place, or appends it if absent. Any attributes or children of the old
    ''' element are dropped. A missing container fails the assert and then throws
    ''' NullReferenceException.
    ''' </summary>
    Private Shared Sub insertOrOverwriteSetting(ByVal aSettingsDOM As XmlDocument, ByRef anInNameSpaceManager As XmlNamespaceManager, ByVal aContainerToInsertInSpec As String, ByVal aValue As String, ByVal aFieldName As String)

        Dim containerHandle As XmlNode = aSettingsDOM.SelectSingleNode(aContainerToInsertInSpec, anInNameSpaceManager)
        System.Diagnostics.Trace.Assert(Not containerHandle Is Nothing, "FENRENOR ASSERT. containerHandle is Nothing. In insertOrOverwriteSetting().")

        Dim toReplace As XmlElement, oldElement As XmlNode
        oldElement = containerHandle.SelectSingleNode(aFieldName, anInNameSpaceManager)
        ' The element is created with no namespace, which is what the unprefixed XPath used by the
        ' lookup above and by the extract helpers matches.
        toReplace = aSettingsDOM.CreateElement(aFieldName)
        toReplace.InnerText = aValue
        If oldElement Is Nothing Then
            containerHandle.AppendChild(toReplace)
        Else
            containerHandle.ReplaceChild(toReplace, oldElement)
        End If

    End Sub

    ''' <summary>
    ''' A missing element leaves anOutDouble unchanged; non-numeric or empty text makes CDbl throw,
    ''' which the calling load method's Catch handles.
    ''' </summary>
    Private Sub extractDoubleFromXmlNode(ByRef anInStruHandle As XmlNode, ByRef anInNsManager As XmlNamespaceManager, ByVal aFieldName As String, ByRef anOutDouble As Double)

        Dim node As XmlNode = anInStruHandle.SelectSingleNode(aFieldName, anInNsManager)
        If node IsNot Nothing Then
            Dim theString As String = node.InnerText
            anOutDouble = CDbl(theString)
        End If

    End Sub

    ''' <summary>
    ''' CInt rounds decimal text, e.g. "12.6" gives 13, and throws on non-numeric text.
    ''' </summary>
    Private Sub extractIntegerFromXmlNode(ByRef anInStruHandle As XmlNode, ByRef anInNsManager As XmlNamespaceManager, ByVal aFieldName As String, ByRef anOutInteger As Integer)

        Dim node As XmlNode = anInStruHandle.SelectSingleNode(aFieldName, anInNsManager)
        If node IsNot Nothing Then
            Dim theString As String = node.InnerText
            anOutInteger = CInt(theString)
        End If

    End Sub

    ''' <summary>
    ''' CBool accepts "True"/"False" in any case and numeric text, so the lower-case "true" in the
    ''' correlation default XML reads as True.
    ''' </summary>
    Private Sub extractBooleanFromXmlNode(ByRef anInStruHandle As XmlNode, ByRef anInNsManager As XmlNamespaceManager, ByVal aFieldName As String, ByRef anOutBoolean As Boolean)

        Dim node As XmlNode = anInStruHandle.SelectSingleNode(aFieldName, anInNsManager)
        If node IsNot Nothing Then
            Dim theString As String = node.InnerText
            anOutBoolean = CBool(theString)
        End If

    End Sub

    Private Sub extractStringFromXmlNode(ByRef anInStruHandle As XmlNode, ByRef anInNsManager As XmlNamespaceManager, ByVal aFieldName As String, ByRef anOutString As String)

        Dim node As XmlNode = anInStruHandle.SelectSingleNode(aFieldName, anInNsManager)
        If node IsNot Nothing Then
            Dim theString As String = node.InnerText
            anOutString = theString
        End If

    End Sub

    ''' <summary>
    ''' Only absoluteMassWindowForXIC of these three is later replaced from the misc settings file.
    ''' </summary>
    Private Sub defaultMiscSettings(ByRef aMiscSettingsStructure2 As miscSettingsStructure2)

        aMiscSettingsStructure2.useAbsoluteMassWindowForXIC = True
        aMiscSettingsStructure2.absoluteMassWindowForXIC = 0.2
        aMiscSettingsStructure2.MSpeakThresholdPercentageForXIC = 80

    End Sub

    ''' <summary>
    ''' Returns the struct node and hands out the parsed document and a namespace manager. If the
    ''' file cannot be parsed, the document stays empty and the select returns Nothing, so each
    ''' caller's SelectSingleNode then throws into its own Catch. If the XPath itself throws, Exit
    ''' Function returns Nothing and the DOM output is left as it was.
    ''' </summary>
    Private Shared Function optionsFileLoad(ByVal aFileName_FullPath As String, ByVal aStructureName As String, ByVal aExpectedMinimumFileSize As Integer, ByRef anInDefaultXML As String, ByRef anInNamespaceSpecificationForStructure As String, ByRef anOutDOMdocument As System.Xml.XmlDocument, ByRef anOutNameSpaceManager As XmlNamespaceManager) As XmlNode

        ' aFileName_FullPath will return nothing on exception or no struct name found

        ' aStructureName is the name of the structure toi look for in the XML file

        ' aExpectedMinimumFileSize determines if a javaXML file is present. XML files may be very small in some cases
        ' of valid files - depending on the membership of the object being serialized. JavaXML files are both
        ' horrendously large (for small membership objecgs and horrendously small for large membership objects
        ' No XML file is more than 4600 in size.

        ' anInDefaultXML is the default XML to use when the optionsfile is not found

        ' anInNamespaceSpecificationForStructure is the namespace of the structure. It will be used to create a name manager.

        ' The following is nasty business that is hopefully robust to changes in the structure being serialized:
        Dim aFileName As String = aFileName_FullPath
        System.Diagnostics.Trace.Assert(isFullPathFileName(aFileName), "FENRENOR ASSERT. Options file is not a full path name: " & aFileName)
        ' Load the default XML into the XML document. 
        Dim theDoc As New System.Xml.XmlDocument
        If System.IO.File.Exists(aFileName) Then ' Load the serialized state if available

            ' Check for incorrectly sized options files
            Dim fileLen As Long
            Dim tStream As System.IO.FileStream
            ' The stream is opened only to measure the length, and is closed before the
            ' StreamReader opens the file again.
            tStream = New IO.FileStream(aFileName, IO.FileMode.Open)
            fileLen = tStream.Length
            System.Diagnostics.Trace.Assert(fileLen > aExpectedMinimumFileSize, "FENRENOR ASSERT. fileLen > " & aExpectedMinimumFileSize & ". File for options seems to be bad - delete it and restart the program.....")
            tStream.Close()

            Dim stream As System.IO.TextReader
            Try
                stream = New System.IO.StreamReader(aFileName)
                theDoc.Load(stream)
                stream.Close()
            Catch e As Exception
                stream.Close()
                MsgBox("Exception, " & e.Message & "..........")
            End Try

        Else ' Load the default XML into the XML document since no state exists in file system yet  
            ' Used only when no file exists yet; nothing is written here, as the caller's Persist
            ' method creates the file.
            theDoc.LoadXml(anInDefaultXML)
        End If
        ' Extract the DOM
        Dim children As XmlNodeList = theDoc.ChildNodes()
        ' Support namespaces  
        anOutNameSpaceManager = New System.Xml.XmlNamespaceManager(theDoc.NameTable)
        ' Prefix a1 must map to the same namespace as the file's struct element, or the a1: step
        ' of the XPath matches nothing.
        anOutNameSpaceManager.AddNamespace("a1", anInNamespaceSpecificationForStructure)
        anOutNameSpaceManager.AddNamespace("SOAP-ENV", "http://schemas.xmlsoap.org/soap/envelope/")

        ' obtain the (only) node or return Nothing
        Dim xPathSpec As String = construct_xPathSpec(aStructureName)
        Dim toReturn As XmlNode
        Try
            ' A well-formed document from another structure or namespace gives Nothing here rather
            ' than an exception.
            toReturn = theDoc.SelectSingleNode(xPathSpec, anOutNameSpaceManager)
            System.Diagnostics.Trace.Assert(Not (toReturn Is Nothing), "FENRENOR ASSERT. toReturn is Nothing. In optionsFileLoad(). anInNamespaceSpecificationForStructure: " & anInNamespaceSpecificationForStructure & vbCrLf & "aFileName: " & aFileName & vbCrLf & "anInDefaultXML: " & anInDefaultXML & vbCrLf & "")
        Catch e As Exception
            Dim errorMessage As String = "Error when using XPath specification '" & xPathSpec & "': " & e.ToString()
            MsgBox(errorMessage)
            Exit Function
        End Try

        ' The DOM is handed out only after the select succeeds without an exception.
        anOutDOMdocument = theDoc
        Return toReturn

    End Function

    ''' <summary>
    ''' E.g. "miscSettingsStructure" gives
    ''' "/SOAP-ENV:Envelope/SOAP-ENV:Body/a1:miscSettingsStructure"; the prefixes resolve through
    ''' the manager built in optionsFileLoad.
    ''' </summary>
    Private Shared Function construct_xPathSpec(ByVal aStructureName As String) As String

        Dim toReturn As String
        toReturn = "/SOAP-ENV:Envelope/SOAP-ENV:Body/a1:" & aStructureName
        Return toReturn

    End Function

    ''' <summary>
    ''' Returns the held instance itself, so callers share it with later loadQuantitationDefinitions
    ''' calls.
    ''' </summary>
    Public Function getQuantitationModesObject() As massSpectrometryBase.QuantitationModes
        Return mQuantitationModes
    End Function

    ''' <summary>
    ''' Appends one mode entry. firstModID and secondModID name quantModificationID values from the
    ''' modification list built below, e.g. 5030 and 5031.
    ''' </summary>
    Private Sub addNewQuantMode(ByVal aUniqueID As Integer, ByVal aNumberOfMods As Integer, ByVal aFirstModID As Integer, ByVal aSecondModID As Integer, ByVal aGUIname As String, ByVal aGUInameIndex As Integer, ByVal aBaseModification As Integer, ByRef anInOutQuantSpecList As ArrayList)
        Dim newQuantSpec As MolecularSharedStructures.quantitationModeStructure
        newQuantSpec.uniqueID = aUniqueID
        newQuantSpec.numberOfMods = aNumberOfMods
        newQuantSpec.firstModID = aFirstModID
        newQuantSpec.secondModID = aSecondModID
        newQuantSpec.GUIname = aGUIname
        newQuantSpec.GUInameIndex = aGUInameIndex
        newQuantSpec.baseModification = aBaseModification
        anInOutQuantSpecList.Add(newQuantSpec)
    End Sub

    ''' <summary>
    ''' Appends one modification entry: an ID, a match pattern, a short display form, the residue
    ''' letter, a mass shift and a name.
    ''' </summary>
    Private Sub addNewQuantModification(ByVal aUniqueID As Integer, ByVal aMatchString As String, ByVal aFormattedString As String, ByVal aAA As String, ByVal aMassDiffFromBase As Double, ByVal aModificationName As String, ByRef anInOutQuantModList As ArrayList)
        Dim newQuantMod As MolecularSharedStructures.quantModificationStructure
        newQuantMod.quantModificationID = aUniqueID
        newQuantMod.matchString = aMatchString
        newQuantMod.formattedString = aFormattedString
        newQuantMod.AA = aAA
        newQuantMod.massDiffFromBase = aMassDiffFromBase
        newQuantMod.modificationName = aModificationName
        anInOutQuantModList.Add(newQuantMod)
    End Sub

    ''' <summary>
    ''' Replaces both lists with new ones, so the caller's previous lists are discarded, and fills
    ''' them with the built-in modes and modifications.
    ''' </summary>
    Private Sub defaultQuantitationSpecificationSettings(ByRef anOutQuantSpecList As ArrayList, ByRef anOutQuantModList As ArrayList)
        ' Stored as each mode's baseModification: 0 for most modes, 1 for the two tag modes.
        Const baseModificationIsArg6 As Integer = 0
        Const baseModificationIsLysine0 As Integer = 1

        anOutQuantSpecList = New ArrayList
        System.Diagnostics.Trace.Assert(Not anOutQuantSpecList Is Nothing, "FENRENOR ASSERT. aQuantitationSpecification is nothing, in defaultQuantitationSpecificationSettings()")

        addNewQuantMode(3002, 2, 5030, 5031, "Arg13C6 and Arg13C65N4C10", 1, baseModificationIsArg6, anOutQuantSpecList) 'Arg13C6515N4
        addNewQuantMode(3001, 1, 5030, 0, "Arg13C6", 0, baseModificationIsArg6, anOutQuantSpecList)
        addNewQuantMode(3003, 1, 5040, 0, "Lys13C6", 2, baseModificationIsArg6, anOutQuantSpecList) 'These two only added so that a QuantitationCode can be created that will situate results between other results
        addNewQuantMode(3004, 2, 5041, 5042, "LysD4 and Lys13C615N2", 3, baseModificationIsArg6, anOutQuantSpecList)
        addNewQuantMode(3006, 1, 5030, 5040, "Arg13C6 and Lys13C6", 4, baseModificationIsArg6, anOutQuantSpecList) 'These two only added so that a QuantitationCode can be created that will situate results between other results

        addNewQuantMode(3007, 2, 5046, 5047, "HysTag", 5, baseModificationIsLysine0, anOutQuantSpecList) 'Hystag d4
        addNewQuantMode(3008, 2, 5046, 5047, "HysTagAmide", 6, baseModificationIsLysine0, anOutQuantSpecList) 'Hystag d4 as amide
        ' A mode with no modifications uses 0 for both IDs.
        addNewQuantMode(3100, 0, 0, 0, "No isotope", 9, baseModificationIsArg6, anOutQuantSpecList)     ' No isotope marker protein searches

        'Old markers, not in use:
        addNewQuantMode(3005, 2, 5030, 5031, "Acetyl K + R Triple(0,6,10)", 7, baseModificationIsArg6, anOutQuantSpecList) 'NOT USED 'Arg13C6515N4
        addNewQuantMode(3010, 1, 5041, 0, "LysD4", 8, baseModificationIsArg6, anOutQuantSpecList) 'NOT USED

        anOutQuantModList = New ArrayList
        'Arginines:
        addNewQuantModification(5030, "\S+\s+\(R-13C6\)", "Arg6", "R", SIX_C12_C13_DIFF, "Arginine-13C6", anOutQuantModList)
        addNewQuantModification(5031, "\S+\s+\(R-full\)", "Arg10", "R", MASS_6C13_4N14_DIFF, "Arginine-13C615N4", anOutQuantModList)
        'Lysines:
        addNewQuantModification(5040, "\S+\s+\(K-13C6\)", "Lys6", "K", SIX_C12_C13_DIFF, "Lysine-13C6", anOutQuantModList)
        addNewQuantModification(5041, "Lysine\s+\(D4\)", "Lys4", "K", FOUR_DEUTERIUM_HYDROGEN_DIFF, "Lysine-D4", anOutQuantModList)
        addNewQuantModification(5042, "\S+\s+\(K-full\)", "Lys8", "K", MASS_6C13_2N14_DIFF, "Lysine-13C615N2", anOutQuantModList)
        addNewQuantModification(5043, "Acetyl\s+\(K\)", "Ac-K", "K", MASS_LYSACETYLE_MASS_DIFF, "Acetyl (K)", anOutQuantModList)
        'Hysteines:
        addNewQuantModification(5044, "Leu", "Leu-d3", "L", LEUD3_DIFF, "Leucine-D3", anOutQuantModList)
        addNewQuantModification(5045, "Oxidation", "Met(ox)", "M", MET_OX_MONO_DIFF, "Oxidation (M)", anOutQuantModList)
        addNewQuantModification(5046, "Hys\s+tag_D0", "CysHy0", "C", FOUR_DEUTERIUM_HYDROGEN_DIFF, "Hys tag_D0", anOutQuantModList)
        addNewQuantModification(5047, "Hys\s+tag_D4", "CysHy4", "C", FOUR_DEUTERIUM_HYDROGEN_DIFF, "Hys tag_D4", anOutQuantModList)

    End Sub

    ''' <summary>
    ''' Defaults for the correlation group; every field here is later read from and written to the
    ''' correlation file.
    ''' </summary>
    Private Shared Sub defaultCorrSettings(ByRef aMascotCorrSettings As correlationSettingsStructure)

        aMascotCorrSettings.doNotInsertNewPeptides = False
        aMascotCorrSettings.insertPeptidesInLCTimeRange = False
        aMascotCorrSettings.startLCtimeForInsertion_Secs = 126
        aMascotCorrSettings.endLCtimeForInsertion_Secs = 534456
        aMascotCorrSettings.leftLCwindowSecs = 60
        aMascotCorrSettings.rightLCwindowSecs = 90

    End Sub

    ''' <summary>
    ''' Same flow as loadOptions, with doNotInsertNewPeptides as the marker. The result is passed
    ''' out through anOutCorrelationSettings and kept in mCorrSettings.
    ''' </summary>
    Public Sub loadCorrSettings(ByVal aFileName As String, ByRef anOutCorrelationSettings As correlationSettingsStructure)

        mCorrelationSettingsFileName_FullPath = MSQFullPath(aFileName)

        System.Diagnostics.Trace.Assert(isFullPathFileName(mCorrelationSettingsFileName_FullPath), "FENRENOR ASSERT. Options file is not a full path name: " & mCorrelationSettingsFileName_FullPath)
        defaultCorrSettings(mCorrSettings)

        Dim useDefaultValues As Boolean
        useDefaultValues = True

        ' The default XML already contains doNotInsertNewPeptides set to true. So when no file
        ' exists, the lookup below finds that node, useDefaultValues becomes False, and the loaded
        ' value True replaces the False from defaultCorrSettings; the file is written below.
        Dim anInDefaultXML As String = "<SOAP-ENV:Envelope" & vbCrLf & "    xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance""                 " & vbCrLf & "    xmlns:xsd=""http://www.w3.org/2001/XMLSchema""                          " & vbCrLf & "    xmlns:SOAP-ENC=""http://schemas.xmlsoap.org/soap/encoding/""            " & vbCrLf & "    xmlns:SOAP-ENV=""http://schemas.xmlsoap.org/soap/envelope/""            " & vbCrLf & "    xmlns:clr=""http://schemas.microsoft.com/soap/encoding/clr/1.0""        " & vbCrLf & "    SOAP-ENV:encodingStyle=""http://schemas.xmlsoap.org/soap/encoding/"">   " & vbCrLf & "  <SOAP-ENV:Body>                                                           " & vbCrLf & "    <a1:correlationSettingsStructure                                        " & vbCrLf & "        id=""ref-1""                                                        " & vbCrLf & "        xmlns:a1=""http://schemas.microsoft.com/clr/nsassem/massSpectrometryBase/Mascot%20Parser%2C%20Version%3D1.0.1419.18653%2C%20Culture%3Dneutral%2C%20PublicKeyToken%3Dnull"">  " & vbCrLf & "      <doNotInsertNewPeptides>true</doNotInsertNewPeptides>  " & vbCrLf & "    </a1:correlationSettingsStructure>                       " & vbCrLf & "  </SOAP-ENV:Body>                                           " & vbCrLf & "</SOAP-ENV:Envelope>                                         " & vbCrLf
        Dim anInNamespaceSpecificationForStructure As String = "http://schemas.microsoft.com/clr/nsassem/massSpectrometryBase/Mascot%20Parser%2C%20Version%3D1.0.1419.18653%2C%20Culture%3Dneutral%2C%20PublicKeyToken%3Dnull"

        Try
            Dim structureNode As XmlNode
            ' Files of 700 bytes or less trip the size assert; the 1200 in the Catch applies only
            ' to its fallback file.
            structureNode = optionsFileLoad(mCorrelationSettingsFileName_FullPath, "correlationSettingsStructure", 700, anInDefaultXML, anInNamespaceSpecificationForStructure, mCorrelationSettingsDOM, mCorrelationSettingsNsManager)
            useDefaultValues = (structureNode.SelectSingleNode("doNotInsertNewPeptides", mCorrelationSettingsNsManager) Is Nothing)
            extractBooleanFromXmlNode(structureNode, mCorrelationSettingsNsManager, "doNotInsertNewPeptides", mCorrSettings.doNotInsertNewPeptides)
            extractBooleanFromXmlNode(structureNode, mCorrelationSettingsNsManager, "insertPeptidesInLCTimeRange", mCorrSettings.insertPeptidesInLCTimeRange)
            extractDoubleFromXmlNode(structureNode, mCorrelationSettingsNsManager, "startLCtimeForInsertion_Secs", mCorrSettings.startLCtimeForInsertion_Secs)
            extractDoubleFromXmlNode(structureNode, mCorrelationSettingsNsManager, "endLCtimeForInsertion_Secs", mCorrSettings.endLCtimeForInsertion_Secs)
            extractDoubleFromXmlNode(structureNode, mCorrelationSettingsNsManager, "leftLCwindowSecs", mCorrSettings.leftLCwindowSecs)
            extractDoubleFromXmlNode(structureNode, mCorrelationSettingsNsManager, "rightLCwindowSecs", mCorrSettings.rightLCwindowSecs)
        Catch ex As Exception
            MsgBox("Could load settings from options file " & mCorrelationSettingsFileName_FullPath & ". Using default values instead." & vbCrLf & vbCrLf & "Some details, exception: " & ex.Message & "..........")
            optionsFileLoad("xyz921.xml", "correlationSettingsStructure", 1200, anInDefaultXML, anInNamespaceSpecificationForStructure, mCorrelationSettingsDOM, mCorrelationSettingsNsManager)
            useDefaultValues = True
        End Try

        ' An existing file lacking doNotInsertNewPeptides is rewritten with every field, keeping
        ' the values that were read from it.
        If useDefaultValues Or Not System.IO.File.Exists(mCorrelationSettingsFileName_FullPath) Then
            PersistCorrSettings()
        End If

        anOutCorrelationSettings = mCorrSettings

    End Sub

    ''' <summary>
    ''' Writes the six correlation fields into the DOM from loadCorrSettings and saves it; doubles
    ''' use Double.ToString, which CDbl reads back in the same culture.
    ''' </summary>
    Public Sub PersistCorrSettings()

        Dim xPathSpec As String = construct_xPathSpec("correlationSettingsStructure")

        insertOrOverwriteSetting(mCorrelationSettingsDOM, mCorrelationSettingsNsManager, xPathSpec, mCorrSettings.doNotInsertNewPeptides.ToString, "doNotInsertNewPeptides")
        insertOrOverwriteSetting(mCorrelationSettingsDOM, mCorrelationSettingsNsManager, xPathSpec, mCorrSettings.insertPeptidesInLCTimeRange.ToString, "insertPeptidesInLCTimeRange")
        insertOrOverwriteSetting(mCorrelationSettingsDOM, mCorrelationSettingsNsManager, xPathSpec, mCorrSettings.startLCtimeForInsertion_Secs.ToString, "startLCtimeForInsertion_Secs")
        insertOrOverwriteSetting(mCorrelationSettingsDOM, mCorrelationSettingsNsManager, xPathSpec, mCorrSettings.endLCtimeForInsertion_Secs.ToString, "endLCtimeForInsertion_Secs")
        insertOrOverwriteSetting(mCorrelationSettingsDOM, mCorrelationSettingsNsManager, xPathSpec, mCorrSettings.leftLCwindowSecs.ToString, "leftLCwindowSecs")
        insertOrOverwriteSetting(mCorrelationSettingsDOM, mCorrelationSettingsNsManager, xPathSpec, mCorrSettings.rightLCwindowSecs.ToString, "rightLCwindowSecs")

        System.Diagnostics.Trace.Assert(isFullPathFileName(mCorrelationSettingsFileName_FullPath), "FENRENOR ASSERT. Options file is not a full path name: " & mCorrelationSettingsFileName_FullPath)
        mCorrelationSettingsDOM.Save(mCorrelationSettingsFileName_FullPath)

    End Sub

    ''' <summary>
    ''' Needs loadCorrSettings to have run first, since the DOM and path it writes to are set there.
    ''' </summary>
    Public Sub newCorrelationSettings(ByRef anInNewSettings As correlationSettingsStructure)
        mCorrSettings = anInNewSettings
        PersistCorrSettings()
    End Sub

    Public Function getCorrSettings() As massSpectrometryBase.correlationSettingsStructure
        Return mCorrSettings
    End Function

End Class
End Namespace
