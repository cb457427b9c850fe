''' <summary>
''' Serializable holder that pairs a Mascot file string with a Wiff file string and an association
''' flag; its ToString shows the Mascot string, marked when the flag is set.
''' </summary>
<Serializable()> Public Class MascotWiffAss
    Private mMascotFileStr As String
    Private mWiffFileStr As String
    ''' <summary>
    ''' The constructor never sets this, so it starts False until isAss is assigned.
    ''' </summary>
    Private mIsAssoc As Boolean

    Public Sub New(ByVal aMascotFileStr As String, ByVal aWiffFileStr As String)
        Me.mMascotFileStr = aMascotFileStr
        Me.mWiffFileStr = aWiffFileStr
    End Sub

    Public Property MascotFileStr() As String
        Get
            Return mMascotFileStr
        End Get
        Set(ByVal Value As String)
            mMascotFileStr = Value
        End Set
    End Property
    Public Property wiffFileStr() As String
        Get
            Return mWiffFileStr
        End Get
        Set(ByVal Value As String)
            mWiffFileStr = Value
        End Set
    End Property
    Public Property isAss() As Boolean
        Get
            Return mIsAssoc
        End Get
        Set(ByVal Value As Boolean)
            mIsAssoc = Value
        End Set
    End Property

    Public Overrides Function ToString() As String
        ' For example, with the flag set and a Mascot string of "a.dat", this returns "<asso.>
        ' a.dat".
        If mIsAssoc = False Then
            Return Me.mMascotFileStr
        Else
            Return "<asso.> " & Me.mMascotFileStr
        End If
    End Function
End Class
