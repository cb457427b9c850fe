Partial Class frmOptions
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
    Friend WithEvents chkNoIPI As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkNoMosquito As System.Windows.Forms.CheckBox
    Friend WithEvents chkNoProteinWithoutABC As System.Windows.Forms.CheckBox
    Friend WithEvents txtScoreA As System.Windows.Forms.TextBox
    Friend WithEvents txtScoreB As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtScoreC As System.Windows.Forms.TextBox
    Friend WithEvents chkAllBoldBlackPepts As System.Windows.Forms.CheckBox
    Friend WithEvents chkCheckedRedPeptides As System.Windows.Forms.CheckBox
    Friend WithEvents chkBoldRedPeptides As System.Windows.Forms.CheckBox
    Friend WithEvents chkLightRedPeptides As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents chkIncludeParensPeptides As System.Windows.Forms.CheckBox
    Friend WithEvents chkBoldBlackCheckedPepts As System.Windows.Forms.CheckBox
    Friend WithEvents txtPeptDefaultScore As System.Windows.Forms.TextBox
    Friend WithEvents cbxQuantMode As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtProtAutoValid As System.Windows.Forms.TextBox
    Friend WithEvents lblRawFile As System.Windows.Forms.Label
    Friend WithEvents cbxRawFileMode As System.Windows.Forms.ComboBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmOptions))
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtScoreA = New System.Windows.Forms.TextBox
        Me.txtScoreB = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtScoreC = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.chkNoIPI = New System.Windows.Forms.CheckBox
        Me.chkNoMosquito = New System.Windows.Forms.CheckBox
        Me.chkIncludeParensPeptides = New System.Windows.Forms.CheckBox
        Me.chkCheckedRedPeptides = New System.Windows.Forms.CheckBox
        Me.chkNoProteinWithoutABC = New System.Windows.Forms.CheckBox
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
        Me.chkBoldRedPeptides = New System.Windows.Forms.CheckBox
        Me.chkBoldBlackCheckedPepts = New System.Windows.Forms.CheckBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.chkLightRedPeptides = New System.Windows.Forms.CheckBox
        Me.chkAllBoldBlackPepts = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtPeptDefaultScore = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.cbxQuantMode = New System.Windows.Forms.ComboBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtProtAutoValid = New System.Windows.Forms.TextBox
        Me.lblRawFile = New System.Windows.Forms.Label
        Me.cbxRawFileMode = New System.Windows.Forms.ComboBox
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(376, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(88, 16)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "Category A >="
        '
        'txtScoreA
        '
        Me.txtScoreA.Location = New System.Drawing.Point(480, 48)
        Me.txtScoreA.Name = "txtScoreA"
        Me.txtScoreA.Size = New System.Drawing.Size(48, 20)
        Me.txtScoreA.TabIndex = 0
        Me.txtScoreA.Text = "33"
        Me.txtScoreA.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtScoreB
        '
        Me.txtScoreB.Location = New System.Drawing.Point(480, 76)
        Me.txtScoreB.Name = "txtScoreB"
        Me.txtScoreB.Size = New System.Drawing.Size(48, 20)
        Me.txtScoreB.TabIndex = 1
        Me.txtScoreB.Text = "25"
        Me.txtScoreB.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(376, 76)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(88, 16)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "Category B >="
        '
        'txtScoreC
        '
        Me.txtScoreC.Location = New System.Drawing.Point(480, 104)
        Me.txtScoreC.Name = "txtScoreC"
        Me.txtScoreC.Size = New System.Drawing.Size(48, 20)
        Me.txtScoreC.TabIndex = 2
        Me.txtScoreC.Text = "20"
        Me.txtScoreC.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(376, 104)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(88, 16)
        Me.Label4.TabIndex = 20
        Me.Label4.Text = "Category C >="
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(416, 328)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 15
        Me.btnCancel.Text = "Cancel"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(496, 328)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 16
        Me.btnOK.Text = "OK"
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(360, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(200, 176)
        Me.GroupBox1.TabIndex = 17
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Classification of preselected peptides by Mascot score"
        '
        'chkNoIPI
        '
        Me.chkNoIPI.Location = New System.Drawing.Point(8, 240)
        Me.chkNoIPI.Name = "chkNoIPI"
        Me.chkNoIPI.Size = New System.Drawing.Size(184, 24)
        Me.chkNoIPI.TabIndex = 4
        Me.chkNoIPI.Text = "Do not show IPI protein hits"
        '
        'chkNoMosquito
        '
        Me.chkNoMosquito.Enabled = False
        Me.chkNoMosquito.Location = New System.Drawing.Point(8, 272)
        Me.chkNoMosquito.Name = "chkNoMosquito"
        Me.chkNoMosquito.Size = New System.Drawing.Size(200, 24)
        Me.chkNoMosquito.TabIndex = 5
        Me.chkNoMosquito.Text = "Do not show mosquito protein hits"
        '
        'chkIncludeParensPeptides
        '
        Me.chkIncludeParensPeptides.Location = New System.Drawing.Point(16, 111)
        Me.chkIncludeParensPeptides.Name = "chkIncludeParensPeptides"
        Me.chkIncludeParensPeptides.Size = New System.Drawing.Size(184, 16)
        Me.chkIncludeParensPeptides.TabIndex = 10
        Me.chkIncludeParensPeptides.Text = "Parenthesized peptides"
        '
        'chkCheckedRedPeptides
        '
        Me.chkCheckedRedPeptides.Checked = True
        Me.chkCheckedRedPeptides.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCheckedRedPeptides.Location = New System.Drawing.Point(184, 40)
        Me.chkCheckedRedPeptides.Name = "chkCheckedRedPeptides"
        Me.chkCheckedRedPeptides.Size = New System.Drawing.Size(128, 16)
        Me.chkCheckedRedPeptides.TabIndex = 11
        Me.chkCheckedRedPeptides.Text = "Checked red only"
        '
        'chkNoProteinWithoutABC
        '
        Me.chkNoProteinWithoutABC.Checked = True
        Me.chkNoProteinWithoutABC.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkNoProteinWithoutABC.Location = New System.Drawing.Point(8, 304)
        Me.chkNoProteinWithoutABC.Name = "chkNoProteinWithoutABC"
        Me.chkNoProteinWithoutABC.Size = New System.Drawing.Size(280, 24)
        Me.chkNoProteinWithoutABC.TabIndex = 6
        Me.chkNoProteinWithoutABC.Text = "Do not show proteins without peptides in A, B or C"
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(0, 351)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Size = New System.Drawing.Size(592, 22)
        Me.StatusBar1.TabIndex = 14
        '
        'chkBoldRedPeptides
        '
        Me.chkBoldRedPeptides.Checked = True
        Me.chkBoldRedPeptides.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkBoldRedPeptides.Location = New System.Drawing.Point(16, 24)
        Me.chkBoldRedPeptides.Name = "chkBoldRedPeptides"
        Me.chkBoldRedPeptides.Size = New System.Drawing.Size(120, 16)
        Me.chkBoldRedPeptides.TabIndex = 7
        Me.chkBoldRedPeptides.Text = "Bold red peptides"
        '
        'chkBoldBlackCheckedPepts
        '
        Me.chkBoldBlackCheckedPepts.Location = New System.Drawing.Point(184, 82)
        Me.chkBoldBlackCheckedPepts.Name = "chkBoldBlackCheckedPepts"
        Me.chkBoldBlackCheckedPepts.Size = New System.Drawing.Size(136, 16)
        Me.chkBoldBlackCheckedPepts.TabIndex = 12
        Me.chkBoldBlackCheckedPepts.Text = "Bold black if checked"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.AddRange(New System.Windows.Forms.Control() {Me.chkLightRedPeptides, Me.chkAllBoldBlackPepts, Me.chkBoldBlackCheckedPepts, Me.chkIncludeParensPeptides, Me.chkBoldRedPeptides, Me.chkCheckedRedPeptides})
        Me.GroupBox2.Location = New System.Drawing.Point(8, 16)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(336, 144)
        Me.GroupBox2.TabIndex = 22
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Include in preselected peptides:"
        '
        'chkLightRedPeptides
        '
        Me.chkLightRedPeptides.Checked = True
        Me.chkLightRedPeptides.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLightRedPeptides.Location = New System.Drawing.Point(16, 53)
        Me.chkLightRedPeptides.Name = "chkLightRedPeptides"
        Me.chkLightRedPeptides.Size = New System.Drawing.Size(120, 16)
        Me.chkLightRedPeptides.TabIndex = 8
        Me.chkLightRedPeptides.Text = "Light red peptides"
        '
        'chkAllBoldBlackPepts
        '
        Me.chkAllBoldBlackPepts.Location = New System.Drawing.Point(16, 82)
        Me.chkAllBoldBlackPepts.Name = "chkAllBoldBlackPepts"
        Me.chkAllBoldBlackPepts.Size = New System.Drawing.Size(136, 16)
        Me.chkAllBoldBlackPepts.TabIndex = 9
        Me.chkAllBoldBlackPepts.Text = "Bold black"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(368, 136)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(112, 40)
        Me.Label2.TabIndex = 21
        Me.Label2.Text = "Protein is validated by default if ABC score is greater than:"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(8, 184)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(168, 32)
        Me.Label5.TabIndex = 23
        Me.Label5.Text = "Preselected peptides validated if score is greater than:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPeptDefaultScore
        '
        Me.txtPeptDefaultScore.Location = New System.Drawing.Point(184, 192)
        Me.txtPeptDefaultScore.Name = "txtPeptDefaultScore"
        Me.txtPeptDefaultScore.Size = New System.Drawing.Size(32, 20)
        Me.txtPeptDefaultScore.TabIndex = 13
        Me.txtPeptDefaultScore.Text = "25"
        Me.txtPeptDefaultScore.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(264, 208)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(112, 16)
        Me.Label6.TabIndex = 24
        Me.Label6.Text = "Quantification mode"
        '
        'cbxQuantMode
        '
        Me.cbxQuantMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxQuantMode.Location = New System.Drawing.Point(384, 208)
        Me.cbxQuantMode.Name = "cbxQuantMode"
        Me.cbxQuantMode.Size = New System.Drawing.Size(176, 21)
        Me.cbxQuantMode.TabIndex = 14
        Me.ToolTip1.SetToolTip(Me.cbxQuantMode, "Select how MSQuant should quantify the experiment")
        '
        'txtProtAutoValid
        '
        Me.txtProtAutoValid.Location = New System.Drawing.Point(480, 152)
        Me.txtProtAutoValid.Name = "txtProtAutoValid"
        Me.txtProtAutoValid.Size = New System.Drawing.Size(48, 20)
        Me.txtProtAutoValid.TabIndex = 25
        Me.txtProtAutoValid.Text = "60"
        Me.txtProtAutoValid.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblRawFile
        '
        Me.lblRawFile.Location = New System.Drawing.Point(264, 256)
        Me.lblRawFile.Name = "lblRawFile"
        Me.lblRawFile.Size = New System.Drawing.Size(96, 16)
        Me.lblRawFile.TabIndex = 26
        Me.lblRawFile.Text = "Raw file type"
        '
        'cbxRawFileMode
        '
        Me.cbxRawFileMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxRawFileMode.Items.AddRange(New Object() {"Analyst", "Finnegan"})
        Me.cbxRawFileMode.Location = New System.Drawing.Point(384, 256)
        Me.cbxRawFileMode.Name = "cbxRawFileMode"
        Me.cbxRawFileMode.Size = New System.Drawing.Size(176, 21)
        Me.cbxRawFileMode.TabIndex = 27
        '
        'frmOptions
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(592, 373)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cbxRawFileMode, Me.lblRawFile, Me.txtProtAutoValid, Me.cbxQuantMode, Me.Label6, Me.Label5, Me.txtPeptDefaultScore, Me.Label2, Me.StatusBar1, Me.chkNoProteinWithoutABC, Me.chkNoMosquito, Me.chkNoIPI, Me.btnOK, Me.btnCancel, Me.txtScoreC, Me.Label4, Me.txtScoreB, Me.Label3, Me.txtScoreA, Me.Label1, Me.GroupBox1, Me.GroupBox2})
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmOptions"
        Me.Text = "MSQuant Options"
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
