' Represents a protein sequence and supplies shared helpers for monoisotopic peptide masses, m/z
' values, b and y fragment ladders, residue lookup from mass gaps, and tryptic digestion.
' effectiveMasses turns a free-text modification string into Arg, Leu, Met and Cys masses, and
' monoMass, monoMassFromLetter and GetAAFromMass all call it first. The ion ladders instead take
' per-residue shifts from a list of modification specifications. The tryptic rule, cutting after K
' or R unless P follows, is repeated in three methods, and the Add methods extend a split list in
' place.
Imports System.Text

Public Class MMaaSequence
    Inherits MMSequence

    ''' <summary>
    ''' Upper-cased copy of the constructor argument. The base class Sequence property is not set by
    ''' this class.
    ''' </summary>
    Private mSeq As String
    Private mHaveAAComp As Boolean
    ''' <summary>
    ''' Residue counts indexed by letter code minus 65, so slot 0 is A and slot 25 is Z.
    ''' determineAAComp fills it on first use.
    ''' </summary>
    Private mAACompArr(25) As Integer ' correspond to 0-25 counting from A

    Public Sub New(ByRef aSeq As String)
        ' Upper-casing lets determineAAComp and the split rules, which compare against capital
        ' letters, handle lower-case input.
        mSeq = aSeq.ToUpper
    End Sub

    ''' <summary>
    ''' Splits mSeq with the tryptic rule and counts the peptides whose monoMass, with
    ''' carbamidomethyl Cys, lies in the inclusive range SMALLEST_ to
    ''' LARGEST_OBSERVABLE_PEPTIDE_MASS. Example: "AKPRGK" gives "AKPR" (no cut after K because P
    ''' follows) and "GK".
    ''' </summary>
    Public Function numObsTrypPepts() As Integer
        Dim k As Integer

        Dim res As Integer
        Dim thisMass As Double

        Dim lPepSb As New System.Text.StringBuilder
        Dim lLastIdx As Integer = mSeq.Length - 1
        Dim keepLoading As Boolean
        Dim thePepStr As String

        For k = 0 To lLastIdx
            lPepSb.Append(mSeq.Chars(k))
            ' The final residue always closes the last peptide, whatever it is, so no residues are
            ' left in the builder after the loop.
            If k = lLastIdx Then
                keepLoading = True
            ElseIf (mSeq.Chars(k) = "K" Or mSeq.Chars(k) = "R") AndAlso mSeq.Chars(k + 1) <> "P" Then
                keepLoading = True
            End If
            If keepLoading Then
                thePepStr = lPepSb.ToString
                ' Lower-cased, this string contains "(c)" and "carbamido", so effectiveMasses
                ' picks 160.03066 for Cys and leaves Arg, Leu and Met normal.
                thisMass = monoMass(thePepStr, "Carbamidomethyl (C)")
                If thisMass >= SMALLEST_OBSERVABLE_PEPTIDE_MASS And _
                            thisMass <= LARGEST_OBSERVABLE_PEPTIDE_MASS Then

                    res += 1
                End If
                ' Clearing the builder and the flag starts the next peptide. Without the reset,
                ' keepLoading would stay True and cut after every residue.
                lPepSb.Length = 0
                keepLoading = False
            End If
        Next

        Return res
    End Function

#Region "AMINO ACID COMPOSITION functions"
    ' counts A..Z
    ' the count for aa "A" will be in mAACompArr(0)
    Protected Sub determineAAComp()
        ' The counts are built once per instance; mSeq never changes after construction, so they
        ' stay valid. A character outside A–Z gives an index outside 0–25 and throws.
        If mHaveAAComp Then Exit Sub ' we should only do this once

        Dim k As Integer
        For k = 0 To mSeq.Length - 1
            mAACompArr(Asc(mSeq.Chars(k)) - Asc("A"c)) += 1
        Next
        mHaveAAComp = True

    End Sub

    ''' <summary>
    ''' Returns how many times theAA occurs, not a yes/no answer. Any character outside upper-case
    ''' A–Z returns 0 without touching the array.
    ''' </summary>
    Public Function hasAA(ByVal theAA As Char) As Integer ' To check if input sequence that consists only of ACDEF GHIKL MNPQR STVWY
        If Not mHaveAAComp Then
            determineAAComp()
        End If

        If theAA >= "A" And theAA <= "Z" Then
            Return mAACompArr(Asc(theAA) - Asc("A"c))
        Else

            Return 0
        End If
    End Function
#End Region


    ' if throw it has an unknown amino acid (not in ACDEFGHIKLMNPQRSTVWY)
    Public Shared Function monoMZProtonated(ByRef aAASequence As String, ByVal aNumProtons As Integer, ByVal aModStr As String) As Double
        ' Computes (M + n × PROTON_MASS) / n. Example: M = 1000 with 2 protons gives (1000 +
        ' 2.0145254) / 2 = 501.0072627. Zero protons divides a Double by zero and returns infinity
        ' rather than throwing.
        Dim lResMass As Double = monoMass(aAASequence, aModStr) + aNumProtons * PROTON_MASS

        lResMass /= aNumProtons

        Return lResMass
    End Function

    ' we proton all charge states of fragment
    Public Shared Function monoMWMuliplyChargedFrag(ByVal aMW As Double, ByVal aChargeState As Integer) As Double
        ' Same formula as monoMZProtonated, applied to a mass already computed. Example: 500 at
        ' charge 1 gives 501.0072627.
        Dim lResMass As Double = aMW + aChargeState * PROTON_MASS

        lResMass /= aChargeState
        Return lResMass
    End Function

    ''' <summary>
    ''' Matches keywords as case-insensitive substrings of aModStr. Any text containing "arg", "leu"
    ''' or "ox" switches that residue to its labelled mass, so unrelated words containing those
    ''' letters also switch it.
    ''' </summary>
    Public Shared Sub effectiveMasses(ByVal aModStr As String, _
                ByRef anOutArgMass As Double, ByRef anOutLeuMass As Double, _
                ByRef anOutMetMass As Double, ByRef anOutCysMass As Double)

        anOutArgMass = ARG_MONO_MASS_NORMAL
        anOutLeuMass = LEU_MONO_MASS_NORMAL
        anOutMetMass = MET_MONO_MASS_NORMAL

        ' This sentinel survives only when the string mentions Cys but none of the four known Cys
        ' keywords; in that case the assertion below also fires.
        anOutCysMass = -1000000000.0

        ' otherwise assume no Arg,Leu,Met mods that might occur on my observed AAs
        Dim lLcModStr As String = aModStr.ToLower

        If lLcModStr.IndexOf("arg") >= 0 Then anOutArgMass = ARG_C6_MONO_MASS

        If lLcModStr.IndexOf("leu") >= 0 Then anOutLeuMass = LEU_D3_MONO_MASS

        If lLcModStr.IndexOf("ox") >= 0 Then anOutMetMass = MET_OX_MONO_MASS

        Dim lTakeCysViable As Boolean = False
        ' Either marker enables the Cys branch, and "nocysmod" itself contains "cys". Keywords are
        ' tested in order, so "carbamido" wins over any later keyword in the same string.
        If lLcModStr.IndexOf("(c)") >= 0 Then lTakeCysViable = True
        If lLcModStr.IndexOf("cys") >= 0 Then lTakeCysViable = True
        If lTakeCysViable Then ' Cys modification
            If lLcModStr.IndexOf("carbamido") >= 0 Then
                anOutCysMass = CYS_CARBAMIDOMETHYL_MONO_MASS
            ElseIf lLcModStr.IndexOf("nocysmod") >= 0 Then
                anOutCysMass = CYS_MONO_MASS_NORMAL
            ElseIf lLcModStr.IndexOf("cyshy0") >= 0 Then
                ' The hys-ala constants are added on top of the carbamidomethyl mass here, whereas
                ' AAMassCalculator uses them as the full Cys mass.
                anOutCysMass = CYS_HYS_ALA_D0 + CYS_CARBAMIDOMETHYL_MONO_MASS
            ElseIf lLcModStr.IndexOf("cyshy4") >= 0 Then
                anOutCysMass = CYS_HYS_ALA_D4 + CYS_CARBAMIDOMETHYL_MONO_MASS
            Else
                Trace.Assert(False, "QRS ASSERT. Cysteine modification not explicit!.")
            End If

        Else
            ' With no Cys marker at all, including an empty string, Cys defaults to
            ' carbamidomethyl.
            anOutCysMass = CYS_CARBAMIDOMETHYL_MONO_MASS
        End If
    End Sub

    Public Shared Function monoMass(ByRef aAASequence As String, ByVal aModStr As String) As Double
        Dim k As Integer
        Dim arg_mass As Double
        Dim cys_mass As Double
        Dim leu_mass As Double
        Dim met_mass As Double

        effectiveMasses(aModStr, arg_mass, leu_mass, met_mass, cys_mass)

        ' effectiveMasses has already run, so an empty string reaches this assertion with Cys at
        ' 160.03066.
        Trace.Assert(aModStr <> "", _
                "QRS ASSERT. Empty modification string!.")

        ' This test is case-sensitive on the original string, unlike effectiveMasses, so the Cys
        ' range check is skipped only when "cyshy" appears in lower case. Otherwise Cys must lie
        ' between 160 and 161 Da unless aModStr is exactly "noCysMod".
        If aModStr.IndexOf("cyshy") < 0 Then
            Trace.Assert((cys_mass > 160.0 AndAlso cys_mass < 161.0) Or aModStr = "noCysMod", _
                    "QRS ASSERT. Cysteine mass (" & CStr(cys_mass) & " Da) is far from the expected value.")
        End If

        ' Starting from water makes the result a neutral peptide mass: the residues plus
        ' 18.010565035. Example: "GK" gives 18.010565035 + 57.02146 + 128.09496 = 203.126985035.
        Dim thisMass As Double = H2O_MASS_MONO ' add the water

        For k = 0 To aAASequence.Length - 1

            Select Case aAASequence.Chars(k)

                Case "A"c
                    thisMass = thisMass + ALA_MONO_MASS
                Case "C"c
                    thisMass = thisMass + cys_mass
                Case "D"c
                    thisMass = thisMass + ASP_MONO_MASS
                Case "E"c
                    thisMass = thisMass + GLU_MONO_MASS
                Case "F"c
                    thisMass = thisMass + PHE_MONO_MASS
                Case "G"c
                    thisMass = thisMass + GLY_MONO_MASS
                Case "H"c
                    thisMass = thisMass + HIS_MONO_MASS
                Case "I"c
                    thisMass = thisMass + ILE_MONO_MASS
                Case "K"c
                    thisMass = thisMass + LYS_MONO_MASS
                Case "L"c
                    thisMass += leu_mass
                Case "M"c
                    thisMass += met_mass

                Case "N"c
                    thisMass = thisMass + ASN_MONO_MASS
                Case "P"c
                    thisMass = thisMass + PRO_MONO_MASS
                Case "Q"c
                    thisMass = thisMass + GLN_MONO_MASS
                Case "R"c
                    thisMass += arg_mass

                Case "S"c
                    thisMass = thisMass + SER_MONO_MASS
                Case "T"c
                    thisMass = thisMass + THR_MONO_MASS
                Case "V"c
                    thisMass = thisMass + VAL_MONO_MASS
                Case "W"c
                    thisMass = thisMass + TRP_MONO_MASS

                Case "Y"c
                    thisMass = thisMass + TYR_MONO_MASS

                ' Any other character, including lower case and "B", adds nothing to the sum.
                Case Else
                    thisMass += 0.0

            End Select
        Next

        Return thisMass

    End Function

    ' this implementaion should be cached --- and/or pre-calculated. Not to be used for computationally intensive applications.
    ' returns monoisotopic mass of AA acid, by letter.
    Public Function monoMassFromLetter(ByRef aLetter As Char, ByVal aModStr As String) As Double

        Dim lArgMass As Double
        Dim lCysMass As Double
        Dim lMetMass As Double
        Dim lLeuMass As Double
        Dim lResMass As Double = 0

        effectiveMasses(aModStr, lArgMass, lLeuMass, lMetMass, lCysMass)
        Select Case aLetter
            Case "A"c
                lResMass = ALA_MONO_MASS
            Case "C"c
                lResMass = lCysMass
            Case "D"c
                lResMass = ASP_MONO_MASS
            Case "E"c
                lResMass = GLU_MONO_MASS
            Case "F"c
                lResMass = PHE_MONO_MASS
            Case "G"c
                lResMass = GLY_MONO_MASS
            Case "H"c
                lResMass = HIS_MONO_MASS
            Case "I"c
                lResMass = ILE_MONO_MASS
            Case "K"c
                lResMass = LYS_MONO_MASS
            Case "L"c
                lResMass = lLeuMass
            Case "M"c
                lResMass = lMetMass
            Case "N"c
                lResMass = ASN_MONO_MASS
            Case "P"c
                lResMass = PRO_MONO_MASS
            Case "Q"c
                lResMass = GLN_MONO_MASS
            Case "R"c
                lResMass = lArgMass
            Case "S"c
                lResMass = SER_MONO_MASS
            Case "T"c
                lResMass = THR_MONO_MASS
            Case "V"c
                lResMass = VAL_MONO_MASS
            Case "W"c
                lResMass = TRP_MONO_MASS
            Case "Y"c
                lResMass = TYR_MONO_MASS
        End Select

        Return lResMass
    End Function

    Private Shared Function constructMassTable(ByRef anInModificationsList As ArrayList) As Double()
        ' Indexed by character code 0–256. Only the twenty standard letters get defaults, with
        ' carbamidomethyl Cys, and no mod string is consulted.
        Dim lResTable(256) As Double
        lResTable(Asc("A")) = ALA_MONO_MASS
        lResTable(Asc("C")) = CYS_CARBAMIDOMETHYL_MONO_MASS ' untruncated monoistopic mass of cys
        lResTable(Asc("D")) = ASP_MONO_MASS
        lResTable(Asc("E")) = GLU_MONO_MASS
        lResTable(Asc("F")) = PHE_MONO_MASS
        lResTable(Asc("G")) = GLY_MONO_MASS
        lResTable(Asc("H")) = HIS_MONO_MASS
        lResTable(Asc("I")) = ILE_MONO_MASS
        lResTable(Asc("K")) = LYS_MONO_MASS
        lResTable(Asc("L")) = LEU_MONO_MASS_NORMAL
        lResTable(Asc("M")) = MET_MONO_MASS_NORMAL
        lResTable(Asc("N")) = ASN_MONO_MASS
        lResTable(Asc("P")) = PRO_MONO_MASS
        lResTable(Asc("Q")) = GLN_MONO_MASS
        lResTable(Asc("R")) = ARG_MONO_MASS_NORMAL
        lResTable(Asc("S")) = SER_MONO_MASS
        lResTable(Asc("T")) = THR_MONO_MASS
        lResTable(Asc("V")) = VAL_MONO_MASS
        lResTable(Asc("W")) = TRP_MONO_MASS
        lResTable(Asc("Y")) = TYR_MONO_MASS

        Dim lSimpModSpec As massSpectrometryBase.simpleModificationSpecification
        Dim lModAA As Integer
        ' Each specification adds its diffFromBase to the entry for the first character of its AA,
        ' so two specifications for one residue accumulate.
        For Each lSimpModSpec In anInModificationsList
            lModAA = AscW(CChar(lSimpModSpec.AA))
            lResTable(lModAA) += lSimpModSpec.diffFromBase

        Next

        Return lResTable
    End Function

    ' Y ion has water attached.
    Public Shared Sub yIonArray(ByRef aSeq As String, ByRef aArray() As Double, _
                ByRef aMaxCalcArrIdx As Integer, ByVal aModStr As String, _
                ByRef anInModificationsList As ArrayList)
        Dim lAaCtr As Integer
        Dim lMassArr() As Double
        lMassArr = constructMassTable(anInModificationsList)
        Dim lResMass As Double = Y_ION_OFFSET

        ' Produces at most length − 1 ions, since the full sequence is not a fragment, capped at
        ' MAX_Y_IONS_TO_DISPLAY. The caller's aArray must hold aMaxCalcArrIdx + 1 entries. A
        ' one-residue or empty sequence gives a negative index and no iterations.
        aMaxCalcArrIdx = Math.Min(aSeq.Length - 2, MMConstModule.MAX_Y_IONS_TO_DISPLAY - 1)

        ' Walks back from the C-terminus, so aArray(0) is y1. Example: "GAK" gives 19.017827735 +
        ' 128.09496 = 147.112787735, then + 71.03711 = 218.149897735, and stops before G.
        For lAaCtr = aSeq.Length - 1 To aSeq.Length - 1 - aMaxCalcArrIdx Step -1 ' assume that first AA is a letter.
            Dim lAA As Char = aSeq.Chars(lAaCtr)
            Dim lAddedMass As Double = lMassArr(AscW(lAA))
            lResMass += lAddedMass

            aArray(aSeq.Length - 1 - lAaCtr) = lResMass
        Next
    End Sub

    Public Shared Sub bIonArray(ByRef aSeq As String, ByRef aArray() As Double, _
                                ByRef maxCalcArrIdx As Integer, ByVal aModStr As String, _
                                ByRef anInModificationsList As ArrayList)

        Dim lArgMass As Double, lLeuMass As Double, lMetMass As Double, lCysMass As Double
        Dim lAaCtr As Integer
        Dim lMassArr() As Double

        If aModStr = "" Then aModStr = "noCysMod"

        effectiveMasses(aModStr, lArgMass, lLeuMass, lMetMass, lCysMass)

        lMassArr = constructMassTable(anInModificationsList)
        ' NOTE DIFFERENCE 
        Dim lResMass As Double = PROTON_MASS

        ' Uses the same bound as yIonArray, including the cap named for y ions.
        maxCalcArrIdx = Math.Min(aSeq.Length - 2, MMConstModule.MAX_Y_IONS_TO_DISPLAY - 1)

        ' b ions start from one proton with no water, unlike y ions, and are built from the
        ' N-terminus. Example: "GAK" gives 1.0072627 + 57.02146 = 58.0287227, then + 71.03711 =
        ' 129.0658327.
        For lAaCtr = 0 To maxCalcArrIdx

            Dim lAA As Char = aSeq.Chars(lAaCtr)
            Dim lAddedMass As Double = lMassArr(AscW(lAA))
            lResMass += lAddedMass

            aArray(lAaCtr) = lResMass
        Next
    End Sub

    Public Shared Function GetAAFromMasses(ByVal aLowerMass As Double, _
                ByVal aHigherMass As Double, ByVal aMassAcc As Double, _
                ByVal aModStr As String) As Char
        ' The residue is identified from the gap between two ladder masses, higher minus lower. A
        ' reversed pair gives a negative gap and "0".
        Dim lMassDiff As Double = aHigherMass - aLowerMass
        Dim lResCh As Char

        lResCh = GetAAFromMass(lMassDiff, aMassAcc, aModStr)
        Return lResCh
    End Function

    Public Shared Function GetAAFromMass(ByVal aMassDiff As Double, _
                ByVal aMassAcc As Double, ByVal aModStr As String) As Char
        Dim lArgMass As Double, lLeuMass As Double, lMetMass As Double, lCysMass As Double

        effectiveMasses(aModStr, lArgMass, lLeuMass, lMetMass, lCysMass)

        Dim lResCh As Char
        ' A residue matches when its mass lies within aMassAcc of the difference.
        Select Case aMassDiff
            ' Ranges are inclusive and tested in order, so with a wide tolerance the first
            ' overlapping Case wins. Example: 128.0 with aMassAcc 0.1 falls in both the K window
            ' (127.99496–128.19496) and the Q window, and "K" is returned.
            Case ALA_MONO_MASS - aMassAcc To ALA_MONO_MASS + aMassAcc
                lResCh = "A"c
            ' Select Case takes the first matching Case, so unlabelled Leu, which has the mass of
            ' Ile, returns "I".
            Case lCysMass - aMassAcc To lCysMass + aMassAcc
                lResCh = "C"c
            Case ASP_MONO_MASS - aMassAcc To ASP_MONO_MASS + aMassAcc
                lResCh = "D"c
            Case GLU_MONO_MASS - aMassAcc To GLU_MONO_MASS + aMassAcc
                lResCh = "E"c
            Case PHE_MONO_MASS - aMassAcc To PHE_MONO_MASS + aMassAcc
                lResCh = "F"c
            Case GLY_MONO_MASS - aMassAcc To GLY_MONO_MASS + aMassAcc
                lResCh = "G"c
            Case HIS_MONO_MASS - aMassAcc To HIS_MONO_MASS + aMassAcc
                lResCh = "H"c
            Case ILE_MONO_MASS - aMassAcc To ILE_MONO_MASS + aMassAcc
                lResCh = "I"c
            Case LYS_MONO_MASS - aMassAcc To LYS_MONO_MASS + aMassAcc
                lResCh = "K"c
            Case lLeuMass - aMassAcc To lLeuMass + aMassAcc
                lResCh = "L"c
            Case lMetMass - aMassAcc To lMetMass + aMassAcc
                lResCh = "M"c
            Case ASN_MONO_MASS - aMassAcc To ASN_MONO_MASS + aMassAcc
                lResCh = "N"c
            Case PRO_MONO_MASS - aMassAcc To PRO_MONO_MASS + aMassAcc
                lResCh = "P"c
            Case GLN_MONO_MASS - aMassAcc To GLN_MONO_MASS + aMassAcc
                lResCh = "Q"c
            Case lArgMass - aMassAcc To lArgMass + aMassAcc
                lResCh = "R"c
            Case SER_MONO_MASS - aMassAcc To SER_MONO_MASS + aMassAcc
                lResCh = "S"c
            Case THR_MONO_MASS - aMassAcc To THR_MONO_MASS + aMassAcc
                lResCh = "T"c
            Case VAL_MONO_MASS - aMassAcc To VAL_MONO_MASS + aMassAcc
                lResCh = "V"c
            Case TRP_MONO_MASS - aMassAcc To TRP_MONO_MASS + aMassAcc
                lResCh = "W"c
            Case TYR_MONO_MASS - aMassAcc To TYR_MONO_MASS + aMassAcc
                lResCh = "Y"c
            ' No window matched, so the character "0" signals an unidentified gap.
            Case Else
                lResCh = "0"c
        End Select


        Return lResCh
    End Function

    Public Shared Sub SplitToPeptHashTable(ByRef aAASeq As String, _
            ByVal aMissedCleav As missedCleavEnum, ByVal whichEnzyme As enzymeEnum, _
            ByVal aMissedCleavOnly As Boolean, _
            ByRef aPeptHshTbl As Hashtable)
        ' Any other enzyme only shows a message; the split below still uses the trypsin rule.
        If whichEnzyme <> enzymeEnum.mmTrypsin Then
            MsgBox("Only trypsin is implemented so far")
        End If

        Dim i As Integer
        Dim lLastIdx As Integer = aAASeq.Length - 1

        Dim keepLoading As Boolean = False
        Dim thePepSb As New System.Text.StringBuilder

        For i = 0 To lLastIdx
            thePepSb.Append(aAASeq.Chars(i))
            If i = lLastIdx Then
                keepLoading = True
            ElseIf (aAASeq.Chars(i) = "K" Or aAASeq.Chars(i) = "R") AndAlso aAASeq.Chars(i + 1) <> "P" Then
                keepLoading = True
            End If
            If keepLoading Then


                ' skip short pepts.
                If thePepSb.Length >= MIN_AA_TO_COUNT_PEPT Then
                    ' The table is not cleared, so repeated calls add counts across sequences.
                    ' Each peptide maps to the number of times it has occurred.
                    If Not aPeptHshTbl.ContainsKey(thePepSb.ToString) Then
                        aPeptHshTbl.Add(thePepSb.ToString, 1)
                    Else
                        aPeptHshTbl(thePepSb.ToString) = CInt(aPeptHshTbl(thePepSb.ToString)) + 1
                    End If

                End If

                thePepSb.Length = 0
                keepLoading = False
            End If

        Next
    End Sub


    ''' <summary>
    ''' Unlike SplitToPeptHashTable, keeps every peptide, short ones and duplicates included, in
    ''' sequence order. The missed-cleavage methods rely on that order to join neighbours. Empty
    ''' input returns an empty list.
    ''' </summary>
    Public Shared Function SplitToPeptArrayList(ByRef aAASeq As String) As ArrayList

        Dim i As Integer
        Dim lLastIdx As Integer = aAASeq.Length - 1

        Dim keepLoading As Boolean
        Dim thePepSb As New System.Text.StringBuilder(70)

        Dim resCol As New ArrayList(100)


        For i = 0 To lLastIdx
            thePepSb.Append(aAASeq.Chars(i))
            If i = lLastIdx Then
                keepLoading = True
            ElseIf (aAASeq.Chars(i) = "K" Or aAASeq.Chars(i) = "R") AndAlso aAASeq.Chars(i + 1) <> "P" Then
                keepLoading = True
            End If
            If keepLoading Then
                resCol.Add(thePepSb.ToString)

                thePepSb.Length = 0
                keepLoading = False
            End If


        Next


        SplitToPeptArrayList = resCol
    End Function

    ' Q&D method simply adding the sequential peptides combined, when one of them is at most two AAs long.
    Public Shared Sub AddMissedCleavageWithinTwoAAs(ByRef aPeptList As ArrayList)
        Dim i As Integer
        ' The For end value is read once, so peptides appended during the loop are never paired
        ' themselves. Example: [AK, GGGR, LLK] adds only "AKGGGR".
        For i = 1 To aPeptList.Count - 1

            If CStr(aPeptList.Item(i - 1)).Length <= 2 Or CStr(aPeptList.Item(i)).Length <= 2 Then

                aPeptList.Add(CStr(aPeptList.Item(i - 1)) & _
                                CStr(aPeptList.Item(i)))

            End If
        Next
    End Sub


    Public Shared Sub AddMissedCleavageTwoAAsOrDEPepts(ByRef aPeptList As ArrayList)
        Dim conditionToFulfill As Boolean = True

        Dim i As Integer
        For i = 1 To aPeptList.Count - 1

            Dim prevPept As String = CStr(aPeptList.Item(i - 1))
            Dim currPept As String = CStr(aPeptList.Item(i))
            Dim doCleav As Boolean
            ' Joins neighbours when either is short, when the second-to-last residue of the first
            ' is D or E, or when the second residue of the next is D or E. The ElseIf branches run
            ' only when both lengths exceed 2, so those indexes are valid. Example: "GDK" then
            ' "LLLR" adds "GDKLLLR".
            If prevPept.Length <= 2 Or currPept.Length <= 2 Then
                doCleav = True
            ElseIf prevPept.Chars(prevPept.Length - 2) = "D"c Or prevPept.Chars(prevPept.Length - 2) = "E"c Then
                doCleav = True
            ElseIf currPept.Chars(1) = "D"c Or currPept.Chars(1) = "E"c Then
                doCleav = True

            End If

            If doCleav = conditionToFulfill Then
                aPeptList.Add(CStr(aPeptList.Item(i - 1)) & _
                                CStr(aPeptList.Item(i)))
            End If
            ' A variable declared inside a VB loop keeps its value between iterations. Without
            ' this reset, one match would join every later pair.
            doCleav = False
        Next
    End Sub

    Public Shared Sub AddOneMissedCleavagePepts(ByRef aPeptList As ArrayList)
        Dim i As Integer

        For i = 1 To aPeptList.Count - 1
            ' Appends each adjacent pair, growing a list of n peptides to 2n − 1 entries. The new
            ' entries are not joined again.
            aPeptList.Add(CStr(aPeptList.Item(i - 1)) & CStr(aPeptList.Item(i)))
        Next

    End Sub

    Public Shared Sub AddMetOxPepts(ByRef aPeptList As ArrayList)
        Dim i As Integer
        ' The end index is fixed at entry, so the appended variants are not processed again. "B"
        ' stands in for an oxidised Met.
        For i = 0 To aPeptList.Count - 1
            Dim lNumMets As Integer = GetNumMet(CStr(aPeptList.Item(i)))
            If lNumMets = 0 Then
                ' do nothing
            ElseIf lNumMets = 1 Then
                Dim lLoMetOxSb As String = CStr(aPeptList.Item(i)).Replace("M"c, "B"c)
                aPeptList.Add(lLoMetOxSb)
            ElseIf lNumMets > 1 Then
                Dim lLoMetIdx As Integer = CStr(aPeptList.Item(i)).IndexOf("M"c)
                Dim lLoMetOxSb As New StringBuilder(CStr(aPeptList.Item(i)))
                lLoMetOxSb(lLoMetIdx) = "B"c
                aPeptList.Add(lLoMetOxSb.ToString)
                ' Restoring the first Met lets the builder be reused, so the next variant has only
                ' the last Met marked.
                lLoMetOxSb(lLoMetIdx) = "M"c
                'set back
                ' do the high mets
                lLoMetIdx = CStr(aPeptList.Item(i)).LastIndexOf("M"c)
                lLoMetOxSb(lLoMetIdx) = "B"c
                aPeptList.Add(lLoMetOxSb.ToString)
                aPeptList.Add(CStr(aPeptList.Item(i)).Replace("M"c, "B"c))

            End If

        Next

    End Sub


    Public Shared Sub AddNtermAcet(ByRef aPeptLst As ArrayList)


    End Sub

    Public Shared Sub AddLeuDxPepts(ByRef aPeptLst As ArrayList, ByVal numDeu As Integer)

    End Sub

    Public Shared Sub AddArgCxPepts(ByRef aPeptLst As ArrayList, ByVal numC13 As Integer)

    End Sub

#Region "GetNumMet"

    ''' <summary>
    ''' Counts upper-case "M" only, which matches peptides split from upper-cased sequences but not
    ''' lower-case input. Example: "MAMK" gives 2, "BAMK" gives 1.
    ''' </summary>
    Public Shared Function GetNumMet(ByRef thePeptSeq As String) As Integer
        Dim thePeptSeqLen As Integer = thePeptSeq.Length

        Dim numMet As Integer
        Dim k As Integer


        For k = 0 To thePeptSeqLen - 1
            If thePeptSeq.Chars(k) = "M" Then
                numMet += 1
            End If
        Next
        Return numMet
    End Function
#End Region


End Class
