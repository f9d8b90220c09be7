Public Class frmTrackingAdjustment

    'REM****************************************************************************************************
    'REM
    'REM Form NAME: frmTrackingAdjustment
    'REM
    'REM PURPOSE: Form used to adjust the tracking speed factor
    'REM
    'REM FUNCTIONS:
    'REM    frmTrackingSpeed_Load
    'REM    HScrollTrackingSpeed_Scroll
    'REM    butOK_Click
    'REM    butCancel_Click
    'REM
    'REM MODIFICATION HISTORY:
    'REM
    'REM DATE:     REV LETTER:    DESCRIPTION:
    'REM 3/9/15     original
    'REM
    'REM***************************************************************************************************

    'REM *** GLOBAL VARIABLES (Declared in modPublicDeclarations)

    Dim sngTrackingSpeedFactor_Original As Single = sngTrackingSpeedFactor

    Private Sub frmTrackingSpeed_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'REM **********************************************************
        'REM
        'REM sub NAME: frmTrackingSpeed_Load
        'REM
        'REM PURPOSE: Current state and settings on opening of forms
        'REM
        'REM    I/P ARGUMENTS:
        'REM
        'REM        none
        'REM
        'REM    O/P ARGUMENTS: none
        'REM
        'REM FUNCTIONS:Display Tracking Adjustment Form
        'REM
        'REM MODIFICATION HISTORY:
        'REM
        'REM DATE:     REV LETTER:    DESCRIPTION:
        'REM 3/5/15      original
        'REM
        'REM***************************************************************************************************

        HScrollTrackingSpeed.Value = sngTrackingSpeedFactor * 100  ' Set slider percenage value
        txtTrackingSpeedFactor.Text = Convert.ToString(sngTrackingSpeedFactor) ' Write text value in text box with value

    End Sub

    Private Sub HScrollTrackingSpeed_Scroll(sender As System.Object, e As System.Windows.Forms.ScrollEventArgs) Handles HScrollTrackingSpeed.Scroll
        'REM **********************************************************
        'REM
        'REM sub NAME: HScrollTrackingSpeed_Scroll
        'REM
        'REM PURPOSE: Update the tracking speed factor from the slider
        'REM
        'REM    I/P ARGUMENTS:
        'REM
        'REM        none
        'REM
        'REM    O/P ARGUMENTS: none
        'REM
        'REM FUNCTIONS: Read scroll value - place in text box
        'REM
        'REM MODIFICATION HISTORY:
        'REM
        'REM DATE:     REV LETTER:    DESCRIPTION:
        'REM 3/5/15      original
        'REM
        'REM***************************************************************************************************

        ' set value - show in text box
        sngTrackingSpeedFactor = HScrollTrackingSpeed.Value / 100
        txtTrackingSpeedFactor.Text = Convert.ToString(sngTrackingSpeedFactor)

    End Sub

    Private Sub butOK_Click(sender As System.Object, e As System.EventArgs) Handles butOK.Click
        'REM **********************************************************
        'REM
        'REM sub NAME: butOK_Click
        'REM
        'REM PURPOSE: Accept the current value
        'REM
        'REM    I/P ARGUMENTS:
        'REM
        'REM        none
        'REM
        'REM    O/P ARGUMENTS: none
        'REM
        'REM FUNCTIONS: If OK then keep the current value and hide the form
        'REM
        'REM MODIFICATION HISTORY:
        'REM
        'REM DATE:     REV LETTER:    DESCRIPTION:
        'REM 3/5/15      original
        'REM
        'REM***************************************************************************************************

        sngTrackingSpeedFactor_Original = sngTrackingSpeedFactor
        Me.Visible = False

    End Sub

    Private Sub butCancel_Click(sender As System.Object, e As System.EventArgs) Handles butCancel.Click
        'REM **********************************************************
        'REM
        'REM sub NAME: butCancel_Click
        'REM
        'REM PURPOSE: Discard the change
        'REM
        'REM    I/P ARGUMENTS:
        'REM
        'REM        none
        'REM
        'REM    O/P ARGUMENTS: none
        'REM
        'REM FUNCTIONS: Cancel choice retain startup value - do not change config file value
        'REM
        'REM MODIFICATION HISTORY:
        'REM
        'REM DATE:     REV LETTER:    DESCRIPTION:
        'REM 3/5/15      original
        'REM
        'REM***************************************************************************************************

        sngTrackingSpeedFactor = sngTrackingSpeedFactor_Original

        Me.Visible = False

    End Sub


End Class
