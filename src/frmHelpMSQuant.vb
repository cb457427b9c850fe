''' <summary>
''' Shows help text in a rich text box filling the form.
''' </summary>
Public Class frmHelpMSQuant

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The help text is the file help.txt beside App.exe.
    ''' </summary>
    Private Sub frmHelpMSQuant_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtHelpBox.Text = System.IO.File.ReadAllText(System.IO.Path.Combine(MSQuant.quantApplication.appPath(), "help.txt"))
    End Sub
End Class
