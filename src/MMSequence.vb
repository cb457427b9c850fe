''' <summary>
''' Abstract base holding one sequence string behind a read-write Sequence property, stored as given
''' with no checks or conversion.
''' </summary>
Public MustInherit Class MMSequence
#Region "sequence data"
    Private mSequence As String
#End Region
#Region "Properties"
    Public Property Sequence() As String
        Get
            Return mSequence
        End Get
        Set(ByVal Value As String)
            mSequence = Value
        End Set
    End Property
#End Region
#Region "Constructors"
    Public Sub New()
    End Sub
#End Region
End Class
