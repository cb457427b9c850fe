Partial Class frmCorrelationSettings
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.chkNoPeptideInsertion = New System.Windows.Forms.CheckBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtInsertionScoreThreshold = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtCorrScoreThreshold = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtLCpeakRatioToMaxThresholdPercentage = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtPeakToBackgroundRatioThreshold = New System.Windows.Forms.TextBox
        Me.chkInsertionPeptidesOnlyInRange = New System.Windows.Forms.CheckBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtInsertionStartRetentionTimeMinutes = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtInsertionEndRetentionTimeMinutes = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtOutlierThreshold = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtCorrKeepBestPercentage = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.rbtnFixedPeptideScore = New System.Windows.Forms.RadioButton
        Me.rbtnAddToPeptideScore = New System.Windows.Forms.RadioButton
        Me.rbtnInheritPeptideScore = New System.Windows.Forms.RadioButton
        Me.txtFixedPeptideScoreConstant = New System.Windows.Forms.TextBox
        Me.txtAddToPeptideScoreConstant = New System.Windows.Forms.TextBox
        Me.txtLeftRetentionTimeSeconds = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtRightRetentionTimeSeconds = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(488, 488)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 18
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(408, 488)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 17
        Me.btnCancel.Text = "Cancel"
        '
        'chkNoPeptideInsertion
        '
        Me.chkNoPeptideInsertion.Location = New System.Drawing.Point(32, 184)
        Me.chkNoPeptideInsertion.Name = "chkNoPeptideInsertion"
        Me.chkNoPeptideInsertion.Size = New System.Drawing.Size(160, 16)
        Me.chkNoPeptideInsertion.TabIndex = 19
        Me.chkNoPeptideInsertion.Text = "Do not insert new peptides"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(32, 208)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(128, 24)
        Me.Label5.TabIndex = 25
        Me.Label5.Text = "Use peptide for insertion if score is greater than:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtInsertionScoreThreshold
        '
        Me.txtInsertionScoreThreshold.Enabled = False
        Me.txtInsertionScoreThreshold.Location = New System.Drawing.Point(216, 208)
        Me.txtInsertionScoreThreshold.Name = "txtInsertionScoreThreshold"
        Me.txtInsertionScoreThreshold.Size = New System.Drawing.Size(32, 20)
        Me.txtInsertionScoreThreshold.TabIndex = 24
        Me.txtInsertionScoreThreshold.Text = "15"
        Me.txtInsertionScoreThreshold.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(32, 40)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(168, 24)
        Me.Label1.TabIndex = 27
        Me.Label1.Text = "Use peptide for correlation if score is greater than:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCorrScoreThreshold
        '
        Me.txtCorrScoreThreshold.Enabled = False
        Me.txtCorrScoreThreshold.Location = New System.Drawing.Point(216, 40)
        Me.txtCorrScoreThreshold.Name = "txtCorrScoreThreshold"
        Me.txtCorrScoreThreshold.Size = New System.Drawing.Size(32, 20)
        Me.txtCorrScoreThreshold.TabIndex = 26
        Me.txtCorrScoreThreshold.Text = "30"
        Me.txtCorrScoreThreshold.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(304, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(216, 24)
        Me.Label2.TabIndex = 29
        Me.Label2.Text = "Ignore candidate LC peaks lower than this percentage of maximum LC peak:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtLCpeakRatioToMaxThresholdPercentage
        '
        Me.txtLCpeakRatioToMaxThresholdPercentage.Enabled = False
        Me.txtLCpeakRatioToMaxThresholdPercentage.Location = New System.Drawing.Point(536, 56)
        Me.txtLCpeakRatioToMaxThresholdPercentage.Name = "txtLCpeakRatioToMaxThresholdPercentage"
        Me.txtLCpeakRatioToMaxThresholdPercentage.Size = New System.Drawing.Size(32, 20)
        Me.txtLCpeakRatioToMaxThresholdPercentage.TabIndex = 28
        Me.txtLCpeakRatioToMaxThresholdPercentage.Text = "20"
        Me.txtLCpeakRatioToMaxThresholdPercentage.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(304, 88)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(216, 16)
        Me.Label3.TabIndex = 30
        Me.Label3.Text = "LC peak to background ratio threshold"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPeakToBackgroundRatioThreshold
        '
        Me.txtPeakToBackgroundRatioThreshold.Enabled = False
        Me.txtPeakToBackgroundRatioThreshold.Location = New System.Drawing.Point(536, 88)
        Me.txtPeakToBackgroundRatioThreshold.Name = "txtPeakToBackgroundRatioThreshold"
        Me.txtPeakToBackgroundRatioThreshold.Size = New System.Drawing.Size(32, 20)
        Me.txtPeakToBackgroundRatioThreshold.TabIndex = 31
        Me.txtPeakToBackgroundRatioThreshold.Text = "3.0"
        Me.txtPeakToBackgroundRatioThreshold.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'chkInsertionPeptidesOnlyInRange
        '
        Me.chkInsertionPeptidesOnlyInRange.Location = New System.Drawing.Point(32, 256)
        Me.chkInsertionPeptidesOnlyInRange.Name = "chkInsertionPeptidesOnlyInRange"
        Me.chkInsertionPeptidesOnlyInRange.Size = New System.Drawing.Size(176, 16)
        Me.chkInsertionPeptidesOnlyInRange.TabIndex = 32
        Me.chkInsertionPeptidesOnlyInRange.Text = "Insert peptides only in range"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(48, 288)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(152, 16)
        Me.Label4.TabIndex = 34
        Me.Label4.Text = "Start retention time [minutes]"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtInsertionStartRetentionTimeMinutes
        '
        Me.txtInsertionStartRetentionTimeMinutes.Location = New System.Drawing.Point(208, 288)
        Me.txtInsertionStartRetentionTimeMinutes.Name = "txtInsertionStartRetentionTimeMinutes"
        Me.txtInsertionStartRetentionTimeMinutes.Size = New System.Drawing.Size(48, 20)
        Me.txtInsertionStartRetentionTimeMinutes.TabIndex = 33
        Me.txtInsertionStartRetentionTimeMinutes.Text = "0"
        Me.txtInsertionStartRetentionTimeMinutes.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(48, 320)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(152, 16)
        Me.Label6.TabIndex = 36
        Me.Label6.Text = "End retention time [minutes]"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtInsertionEndRetentionTimeMinutes
        '
        Me.txtInsertionEndRetentionTimeMinutes.Location = New System.Drawing.Point(208, 320)
        Me.txtInsertionEndRetentionTimeMinutes.Name = "txtInsertionEndRetentionTimeMinutes"
        Me.txtInsertionEndRetentionTimeMinutes.Size = New System.Drawing.Size(48, 20)
        Me.txtInsertionEndRetentionTimeMinutes.TabIndex = 35
        Me.txtInsertionEndRetentionTimeMinutes.Text = "9999"
        Me.txtInsertionEndRetentionTimeMinutes.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(32, 80)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(128, 16)
        Me.Label7.TabIndex = 38
        Me.Label7.Text = "Outlier threshold [secs]"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtOutlierThreshold
        '
        Me.txtOutlierThreshold.Enabled = False
        Me.txtOutlierThreshold.Location = New System.Drawing.Point(216, 76)
        Me.txtOutlierThreshold.Name = "txtOutlierThreshold"
        Me.txtOutlierThreshold.Size = New System.Drawing.Size(32, 20)
        Me.txtOutlierThreshold.TabIndex = 37
        Me.txtOutlierThreshold.Text = "40"
        Me.txtOutlierThreshold.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(32, 112)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(176, 24)
        Me.Label8.TabIndex = 40
        Me.Label8.Text = "Keep this percentage of LC points for final correlation constants:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCorrKeepBestPercentage
        '
        Me.txtCorrKeepBestPercentage.Enabled = False
        Me.txtCorrKeepBestPercentage.Location = New System.Drawing.Point(216, 112)
        Me.txtCorrKeepBestPercentage.Name = "txtCorrKeepBestPercentage"
        Me.txtCorrKeepBestPercentage.Size = New System.Drawing.Size(32, 20)
        Me.txtCorrKeepBestPercentage.TabIndex = 39
        Me.txtCorrKeepBestPercentage.Text = "50"
        Me.txtCorrKeepBestPercentage.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(40, 376)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(160, 16)
        Me.Label9.TabIndex = 41
        Me.Label9.Text = "Score for inserted peptides:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'rbtnFixedPeptideScore
        '
        Me.rbtnFixedPeptideScore.Checked = True
        Me.rbtnFixedPeptideScore.Enabled = False
        Me.rbtnFixedPeptideScore.Location = New System.Drawing.Point(40, 400)
        Me.rbtnFixedPeptideScore.Name = "rbtnFixedPeptideScore"
        Me.rbtnFixedPeptideScore.Size = New System.Drawing.Size(88, 16)
        Me.rbtnFixedPeptideScore.TabIndex = 42
        Me.rbtnFixedPeptideScore.TabStop = True
        Me.rbtnFixedPeptideScore.Text = "Fixed to:"
        '
        'rbtnAddToPeptideScore
        '
        Me.rbtnAddToPeptideScore.Enabled = False
        Me.rbtnAddToPeptideScore.Location = New System.Drawing.Point(40, 424)
        Me.rbtnAddToPeptideScore.Name = "rbtnAddToPeptideScore"
        Me.rbtnAddToPeptideScore.Size = New System.Drawing.Size(88, 16)
        Me.rbtnAddToPeptideScore.TabIndex = 43
        Me.rbtnAddToPeptideScore.Text = "Increase by:"
        '
        'rbtnInheritPeptideScore
        '
        Me.rbtnInheritPeptideScore.Enabled = False
        Me.rbtnInheritPeptideScore.Location = New System.Drawing.Point(40, 448)
        Me.rbtnInheritPeptideScore.Name = "rbtnInheritPeptideScore"
        Me.rbtnInheritPeptideScore.Size = New System.Drawing.Size(80, 16)
        Me.rbtnInheritPeptideScore.TabIndex = 44
        Me.rbtnInheritPeptideScore.Text = "Inherit"
        '
        'txtFixedPeptideScoreConstant
        '
        Me.txtFixedPeptideScoreConstant.Enabled = False
        Me.txtFixedPeptideScoreConstant.Location = New System.Drawing.Point(136, 400)
        Me.txtFixedPeptideScoreConstant.Name = "txtFixedPeptideScoreConstant"
        Me.txtFixedPeptideScoreConstant.Size = New System.Drawing.Size(40, 20)
        Me.txtFixedPeptideScoreConstant.TabIndex = 45
        Me.txtFixedPeptideScoreConstant.Text = "99"
        Me.txtFixedPeptideScoreConstant.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtAddToPeptideScoreConstant
        '
        Me.txtAddToPeptideScoreConstant.Enabled = False
        Me.txtAddToPeptideScoreConstant.Location = New System.Drawing.Point(136, 424)
        Me.txtAddToPeptideScoreConstant.Name = "txtAddToPeptideScoreConstant"
        Me.txtAddToPeptideScoreConstant.Size = New System.Drawing.Size(40, 20)
        Me.txtAddToPeptideScoreConstant.TabIndex = 46
        Me.txtAddToPeptideScoreConstant.Text = "1000"
        Me.txtAddToPeptideScoreConstant.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtLeftRetentionTimeSeconds
        '
        Me.txtLeftRetentionTimeSeconds.Location = New System.Drawing.Point(528, 120)
        Me.txtLeftRetentionTimeSeconds.Name = "txtLeftRetentionTimeSeconds"
        Me.txtLeftRetentionTimeSeconds.Size = New System.Drawing.Size(40, 20)
        Me.txtLeftRetentionTimeSeconds.TabIndex = 48
        Me.txtLeftRetentionTimeSeconds.Text = "60"
        Me.txtLeftRetentionTimeSeconds.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(304, 128)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(216, 16)
        Me.Label10.TabIndex = 47
        Me.Label10.Text = "Left LC window [secs]"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(288, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(288, 176)
        Me.GroupBox1.TabIndex = 49
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "LC peak detection"
        '
        'txtRightRetentionTimeSeconds
        '
        Me.txtRightRetentionTimeSeconds.Location = New System.Drawing.Point(528, 152)
        Me.txtRightRetentionTimeSeconds.Name = "txtRightRetentionTimeSeconds"
        Me.txtRightRetentionTimeSeconds.Size = New System.Drawing.Size(40, 20)
        Me.txtRightRetentionTimeSeconds.TabIndex = 51
        Me.txtRightRetentionTimeSeconds.Text = "90"
        Me.txtRightRetentionTimeSeconds.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(304, 160)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(216, 16)
        Me.Label11.TabIndex = 50
        Me.Label11.Text = "Right LC window [secs]"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox2
        '
        Me.GroupBox2.Location = New System.Drawing.Point(32, 352)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(208, 120)
        Me.GroupBox2.TabIndex = 52
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Score for inserted peptides:"
        '
        'GroupBox3
        '
        Me.GroupBox3.Location = New System.Drawing.Point(24, 168)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(240, 312)
        Me.GroupBox3.TabIndex = 53
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Insertion of new peptides"
        '
        'GroupBox4
        '
        Me.GroupBox4.Location = New System.Drawing.Point(24, 16)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(240, 136)
        Me.GroupBox4.TabIndex = 54
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Rentention time correlation"
        '
        'frmCorrelationSettings
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(584, 525)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtRightRetentionTimeSeconds, Me.Label11, Me.txtLeftRetentionTimeSeconds, Me.Label10, Me.txtAddToPeptideScoreConstant, Me.txtFixedPeptideScoreConstant, Me.rbtnInheritPeptideScore, Me.rbtnAddToPeptideScore, Me.rbtnFixedPeptideScore, Me.Label9, Me.Label8, Me.txtCorrKeepBestPercentage, Me.Label7, Me.txtOutlierThreshold, Me.Label6, Me.txtInsertionEndRetentionTimeMinutes, Me.Label4, Me.txtInsertionStartRetentionTimeMinutes, Me.chkInsertionPeptidesOnlyInRange, Me.txtPeakToBackgroundRatioThreshold, Me.Label3, Me.Label2, Me.txtLCpeakRatioToMaxThresholdPercentage, Me.Label1, Me.txtCorrScoreThreshold, Me.Label5, Me.txtInsertionScoreThreshold, Me.chkNoPeptideInsertion, Me.btnOK, Me.btnCancel, Me.GroupBox4, Me.GroupBox2, Me.GroupBox3, Me.GroupBox1})
        Me.Name = "frmCorrelationSettings"
        Me.Text = "Correlation Settings"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents txtPeakToBackgroundRatioThreshold As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtInsertionScoreThreshold As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents chkNoPeptideInsertion As System.Windows.Forms.CheckBox
    Friend WithEvents txtCorrScoreThreshold As System.Windows.Forms.TextBox
    Friend WithEvents txtLCpeakRatioToMaxThresholdPercentage As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkInsertionPeptidesOnlyInRange As System.Windows.Forms.CheckBox
    Friend WithEvents txtInsertionStartRetentionTimeMinutes As System.Windows.Forms.TextBox
    Friend WithEvents txtInsertionEndRetentionTimeMinutes As System.Windows.Forms.TextBox
    Friend WithEvents txtOutlierThreshold As System.Windows.Forms.TextBox
    Friend WithEvents txtCorrKeepBestPercentage As System.Windows.Forms.TextBox
    Friend WithEvents txtRightRetentionTimeSeconds As System.Windows.Forms.TextBox
    Friend WithEvents rbtnFixedPeptideScore As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnAddToPeptideScore As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnInheritPeptideScore As System.Windows.Forms.RadioButton
    Friend WithEvents txtLeftRetentionTimeSeconds As System.Windows.Forms.TextBox
    Friend WithEvents txtFixedPeptideScoreConstant As System.Windows.Forms.TextBox
    Friend WithEvents txtAddToPeptideScoreConstant As System.Windows.Forms.TextBox
End Class
