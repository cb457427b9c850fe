Partial Class frmHelpMSQuant
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents txtHelpBox As System.Windows.Forms.RichTextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.txtHelpBox = New System.Windows.Forms.RichTextBox()
        Me.SuspendLayout()
        '
        'txtHelpBox
        '
        Me.txtHelpBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtHelpBox.Name = "txtHelpBox"
        Me.txtHelpBox.Size = New System.Drawing.Size(416, 333)
        Me.txtHelpBox.TabIndex = 0
        Me.txtHelpBox.Text = ""
        '
        'frmHelpMSQuant
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(416, 333)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtHelpBox})
        Me.Name = "frmHelpMSQuant"
        Me.Text = "MSQuant Help"
        Me.ResumeLayout(False)

    End Sub

End Class
