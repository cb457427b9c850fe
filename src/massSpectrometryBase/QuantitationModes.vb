Imports MolecularSharedStructures

Namespace massSpectrometryBase
''' <summary>
''' Holds the quantitation modes and their modifications, as quantApplication loads them from the
''' quantitation definitions file.
''' </summary>
Public Class QuantitationModes
    ''' <summary>
    ''' Both lists are Nothing until setFullQuantDefinitions is called, so every reader below checks
    ''' for Nothing first.
    ''' </summary>
    Private mFullQuantDefinitions As fullQuantDefinitionsStructure

    ''' <summary>
    ''' Hands out a copy of the structure, but the two ArrayLists in it are the same objects held
    ''' here.
    ''' </summary>
    Public Sub getFullQuantDefinitions(ByRef anOutFullQuantDefinitions As fullQuantDefinitionsStructure)
        anOutFullQuantDefinitions = mFullQuantDefinitions
    End Sub

    ''' <summary>
    ''' Keeps the caller's lists rather than copies, so later changes the caller makes to them
    ''' change these definitions too.
    ''' </summary>
    Public Sub setFullQuantDefinitions(ByVal aFullQuantDefinitions As fullQuantDefinitionsStructure)
        mFullQuantDefinitions = aFullQuantDefinitions
    End Sub

    ''' <summary>
    ''' A new list of the modes, sorted by GUInameIndex; empty while nothing is loaded.
    ''' </summary>
    Public Function getQuantSpecificationList_GUIIndexOrder() As ArrayList
        ' A new list, so sorting it leaves quantSpecList in its stored order.
        Dim toReturn As New ArrayList
        If Not mFullQuantDefinitions.quantSpecList Is Nothing Then
            toReturn.AddRange(mFullQuantDefinitions.quantSpecList)
        End If
        toReturn.Sort(New SortByGUInameIndex)
        Return toReturn
    End Function

    ''' <summary>
    ''' The uniqueID of the first mode in the list, or -1 (no mode) while nothing is loaded.
    ''' </summary>
    Public Function getFirstQuantitationCode() As Integer
        Dim toReturn As Integer = -1
        If Not mFullQuantDefinitions.quantSpecList Is Nothing AndAlso mFullQuantDefinitions.quantSpecList.Count > 0 Then
            ' First in stored order, not in GUInameIndex order.
            Dim firstMode As quantitationModeStructure = CType(mFullQuantDefinitions.quantSpecList.Item(0), quantitationModeStructure)
            toReturn = firstMode.uniqueID
        End If
        Return toReturn
    End Function

    Public Function getQuantModification(ByVal aQuantModificationID As Integer) As quantModificationStructure
        ' Left at its default (ID 0, strings Nothing) when no match is found; that value is
        ' returned if the assert does not end the run.
        Dim toReturn As quantModificationStructure
        Dim found As Boolean = False
        If Not mFullQuantDefinitions.quantModList Is Nothing Then
            ' Linear search; with duplicate IDs the first in the list wins.
            For Each quantMod As quantModificationStructure In mFullQuantDefinitions.quantModList
                If quantMod.quantModificationID = aQuantModificationID Then
                    toReturn = quantMod
                    found = True
                    Exit For
                End If
            Next
        End If
        Trace.Assert(found, "FENRENOR ASSERT. Unknown quantitation modification: " & aQuantModificationID)
        Return toReturn
    End Function

    Private Class SortByGUInameIndex
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim xCast As quantitationModeStructure = CType(x, quantitationModeStructure)
            Dim yCast As quantitationModeStructure = CType(y, quantitationModeStructure)
            ' Ascending by GUInameIndex: indexes 3, 1, 2 sort to 1, 2, 3.
            Return xCast.GUInameIndex.CompareTo(yCast.GUInameIndex)
        End Function
    End Class
End Class
End Namespace
