''' <summary>
''' The protein and peptide hits that the correlation, LC peak finding and the peptide table
''' share, and the quantitation definitions that quantApplication saves with SoapFormatter.
''' </summary>
Namespace MolecularSharedStructures

    ''' <summary>
    ''' A structure: a copy shares the same pepts list object, so adding or removing peptides
    ''' through one copy shows in every other copy.
    ''' </summary>
    Public Structure ProteinHitStructure
        Dim accNum As String
        Dim protName As String
        Dim MW As Double
        Dim hitNumber As Integer
        Dim resultFilePath As String
        ''' <summary>PeptideHitStructure items.</summary>
        Dim pepts As ArrayList
    End Structure

    ''' <summary>
    ''' Kept boxed in ArrayLists, so changing a PeptideHitStructure read out of a list changes only
    ''' that copy until it is written back into the list.
    ''' </summary>
    Public Structure PeptideHitStructure
        Dim AASequence As String
        Dim AASequencePlusMods As String
        Dim secSequence As String
        Dim seq1 As String
        Dim seq2 As String
        Dim importedAcc As String
        Dim rawFileID As Integer
        Dim rawFileFullPath As String
        Dim charge As Integer
        Dim rank As Integer
        Dim MascotScore As Double
        Dim firstDeltaScore As Double
        Dim measuredMZ As Double
        Dim measuredMW As Double
        Dim MascotCalculatedMW As Double
        Dim calculatedMassNoMods As Double
        Dim calibratedMeasuredMZ As Double
        Dim calibratedMeasuredMass As Double
        Dim uncalibratedMSCentroidMass As Double
        Dim calibratedMSCentroidMass As Double
        Dim neutralMScentroidForLCMax As Double
        Dim lowerMZuncalib As Double
        Dim higherMZuncalib As Double
        Dim evenHigherMZuncalib As Double
        Dim AAsMatchingTheFilter As Integer
        ''' <summary>quantModCount items.</summary>
        Dim modHits As ArrayList
        Dim MSMSretentionTimeMinutes As Double
        Dim retentionTimeCentroid As Double
        Dim estimatedLCPeakWidth As Double
        Dim LCpeakDetectionTimeCentroidSeconds As Double
        Dim LCMaxTimeSeconds As Double
        Dim LCMaxIntensity As Double
        Dim LCMaxCycle As Integer
        ''' <summary>signalStructure items, one per MS scan.</summary>
        Dim lowerLCpeakProfile As ArrayList
        Dim higherLCpeakProfile As ArrayList
        Dim evenHigherLCpeakProfile As ArrayList
        Dim totalLCSignalWT As Double
        Dim totalLCPeakAreaWT As Double
        Dim totalLCSignalStableIsotope As Double
        Dim totalLCSignalEvenHigherStableIsotope As Double
        Dim usedForQuantitation_maxWTintensity As Double
        Dim stableIsotopeRatio As Double
        Dim stableIsotopeRatioStDev As Double
        Dim stableEvenHigherIsotopeRatio As Double
        Dim stableEvenHigherIsotopeRatioStDev As Double
        Dim ratiosCorrelation As Double
        Dim useForQuantitation As Boolean
        Dim goodMSpeak As Boolean
        Dim badPeakReason As String
        Dim verified As Boolean
    End Structure

    ''' <summary>
    ''' getFirstQuantitationCode returns the uniqueID of the first stored mode, and
    ''' getQuantSpecificationList_GUIIndexOrder sorts on GUInameIndex ascending; modes with equal
    ''' GUInameIndex come out in no guaranteed order.
    ''' </summary>
    <Serializable()> Public Structure quantitationModeStructure
        Dim uniqueID As Integer
        Dim numberOfMods As Integer
        Dim firstModID As Integer
        Dim secondModID As Integer
        Dim GUIname As String
        Dim GUInameIndex As Integer
        Dim baseModification As Integer
    End Structure

    ''' <summary>
    ''' getQuantModification finds a modification by quantModificationID and takes the first match;
    ''' formatMods prints its formattedString after the count, as in "2 Arg6".
    ''' </summary>
    <Serializable()> Public Structure quantModificationStructure
        Dim quantModificationID As Integer
        Dim matchString As String
        Dim formattedString As String
        Dim AA As String
        Dim massDiffFromBase As Double
        Dim modificationName As String
    End Structure

    ''' <summary>
    ''' Copying this structure copies only the two list references, so QuantitationModes and every
    ''' caller that got or set the definitions share the same lists.
    ''' </summary>
    <Serializable()> Public Structure fullQuantDefinitionsStructure
        ''' <summary>quantitationModeStructure items.</summary>
        Dim quantSpecList As ArrayList
        ''' <summary>quantModificationStructure items.</summary>
        Dim quantModList As ArrayList
    End Structure

    ''' <summary>
    ''' formatMods skips entries with a count of 0 or less; a quantModificationID that is not in
    ''' quantModList fails the assert in getQuantModification.
    ''' </summary>
    <Serializable()> Public Structure quantModCount
        Dim quantModificationID As Integer
        Dim count As Integer
    End Structure

End Namespace
