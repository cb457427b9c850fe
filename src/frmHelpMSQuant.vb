''' <summary>
''' Shows help text in a rich text box filling the form.
''' </summary>
Public Class frmHelpMSQuant

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub frmHelpMSQuant_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
End Class
