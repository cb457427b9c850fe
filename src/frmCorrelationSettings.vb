Option Strict On

Public Class frmCorrelationSettings

    Sub New(ByVal aSettings As massSpectrometryBase.correlationSettingsStructure, ByRef aMainForm As frmMainForm)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        mMainForm = aMainForm

        mSettings = aSettings
        fillInDialog(aSettings)
    End Sub

    Private mSettings As massSpectrometryBase.correlationSettingsStructure
    Private mMainForm As frmMainForm


    'this routine is used to fill the dialog with the 
    'current values in the structure aSettings ..
    Private Sub fillInDialog(ByRef aSettings As massSpectrometryBase.correlationSettingsStructure)
        chkNoPeptideInsertion.Checked = aSettings.doNotInsertNewPeptides
        chkInsertionPeptidesOnlyInRange.Checked = aSettings.insertPeptidesInLCTimeRange


        Dim startMinutes As Double
        ' Stored seconds are shown as minutes, e.g. 150 seconds displays as 2.5.
        startMinutes = aSettings.startLCtimeForInsertion_Secs / 60
        Dim endMinutes As Double
        endMinutes = aSettings.endLCtimeForInsertion_Secs / 60

        txtInsertionStartRetentionTimeMinutes.Text = startMinutes.ToString
        txtInsertionEndRetentionTimeMinutes.Text = endMinutes.ToString

        txtLeftRetentionTimeSeconds.Text = aSettings.leftLCwindowSecs.ToString
        txtRightRetentionTimeSeconds.Text = aSettings.rightLCwindowSecs.ToString

    End Sub

    'this routine is used to take the values in the dialog
    'and place them in the structure aSettings ..
    Private Sub readOffDialog(ByRef aSettings As massSpectrometryBase.correlationSettingsStructure)
        aSettings.doNotInsertNewPeptides = chkNoPeptideInsertion.Checked
        aSettings.insertPeptidesInLCTimeRange = chkInsertionPeptidesOnlyInRange.Checked


        ' Minutes are stored as seconds, e.g. 2.5 entered becomes 150. CDbl parses with the
        ' current culture and throws on text that is not a number, so OK then never reaches Close.
        aSettings.startLCtimeForInsertion_Secs = 60.0 * CDbl(txtInsertionStartRetentionTimeMinutes.Text)
        aSettings.endLCtimeForInsertion_Secs = 60.0 * CDbl(txtInsertionEndRetentionTimeMinutes.Text)
        aSettings.leftLCwindowSecs = CDbl(txtLeftRetentionTimeSeconds.Text)
        aSettings.rightLCwindowSecs = CDbl(txtRightRetentionTimeSeconds.Text)

    End Sub

    ''' <summary>
    ''' The fields must be read into mSettings before it is handed to the main form, or the main
    ''' form gets the values the dialog opened with.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal anEvent As System.EventArgs) Handles btnOK.Click
        'we need to write these values back into the object in the form lookup
        readOffDialog(mSettings)

        'write back the parameters ..
        mMainForm.setCorrSettings(mSettings)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes without passing anything back to the main form.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

End Class
