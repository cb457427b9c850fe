Partial Class frmFinneganSpectra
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

    'Windows Form Designer requires the following procedure
    'It can be modified in the Windows Form Designer.  
    'Do not modify it in the code editor.
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents chkLines As System.Windows.Forms.CheckBox
    Friend WithEvents AxXSpecDisplay1 As AxXCALIBURDISPLAYSLib.AxXSpecDisplay
    Friend WithEvents lblMaxValue As System.Windows.Forms.Label
    Friend WithEvents btnTest1 As System.Windows.Forms.Button
    Private components As System.ComponentModel.IContainer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmFinneganSpectra))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.AxXSpecDisplay1 = New AxXCALIBURDISPLAYSLib.AxXSpecDisplay
        Me.btnTest1 = New System.Windows.Forms.Button
        Me.chkLines = New System.Windows.Forms.CheckBox
        Me.lblMaxValue = New System.Windows.Forms.Label
        CType(Me.AxXSpecDisplay1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'AxXSpecDisplay1
        '
        Me.AxXSpecDisplay1.Enabled = True
        Me.AxXSpecDisplay1.Location = New System.Drawing.Point(8, 40)
        Me.AxXSpecDisplay1.Name = "AxXSpecDisplay1"
        Me.AxXSpecDisplay1.OcxState = CType(resources.GetObject("AxXSpecDisplay1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxXSpecDisplay1.Size = New System.Drawing.Size(656, 280)
        Me.AxXSpecDisplay1.TabIndex = 1
        '
        'btnTest1
        '
        Me.btnTest1.Enabled = False
        Me.btnTest1.Location = New System.Drawing.Point(592, 320)
        Me.btnTest1.Name = "btnTest1"
        Me.btnTest1.Size = New System.Drawing.Size(56, 24)
        Me.btnTest1.TabIndex = 2
        Me.btnTest1.Text = "Test1"
        '
        'chkLines
        '
        Me.chkLines.Location = New System.Drawing.Point(16, 336)
        Me.chkLines.Name = "chkLines"
        Me.chkLines.Size = New System.Drawing.Size(56, 24)
        Me.chkLines.TabIndex = 3
        Me.chkLines.Text = "Lines"
        '
        'lblMaxValue
        '
        Me.lblMaxValue.Font = New System.Drawing.Font("Lucida Console", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMaxValue.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblMaxValue.Location = New System.Drawing.Point(164, 8)
        Me.lblMaxValue.Name = "lblMaxValue"
        Me.lblMaxValue.Size = New System.Drawing.Size(344, 23)
        Me.lblMaxValue.TabIndex = 4
        Me.lblMaxValue.Text = "<>"
        Me.lblMaxValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmFinneganSpectra
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(672, 381)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblMaxValue, Me.chkLines, Me.btnTest1, Me.AxXSpecDisplay1})
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmFinneganSpectra"
        Me.Text = "frmFinneganSpectra"
        CType(Me.AxXSpecDisplay1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
