''' <summary>
''' Button state and interrupt flag for the long runs of frmWitz: while a run goes on, the exit
''' button turns into a cancel button whose click sets InterruptRequested.
''' </summary>
Module ConfigureHelper
  Public Enum MyInterrupts
    NoInterrupt
    InterruptRequested
  End Enum

  Public InterruptRequested As MyInterrupts = MyInterrupts.NoInterrupt

  ''' <summary>
  ''' False: disables the form's other buttons, captions the exit button "Cancel", clears an
  ''' earlier interrupt and shows "Running.." in the status bar. True: enables them all again and
  ''' captions the exit button "Exit".
  ''' </summary>
  Public Sub EnableButtons(ByVal bEnable As Boolean, ByVal oExitButton As Button, ByVal oForm As Form)
    EnableButtonsIn(oForm, bEnable, oExitButton)
    oExitButton.Enabled = True
    If bEnable Then
      oExitButton.Text = "Exit"
    Else
      oExitButton.Text = "Cancel"
      InterruptRequested = MyInterrupts.NoInterrupt
      For Each oStrip As StatusStrip In oForm.Controls.OfType(Of StatusStrip)()
        For Each oLabel As ToolStripStatusLabel In oStrip.Items.OfType(Of ToolStripStatusLabel)()
          oLabel.Text = "Running.."
        Next
      Next
    End If
    Application.DoEvents()
  End Sub

  Private Sub EnableButtonsIn(ByVal oParent As Control, ByVal bEnable As Boolean, ByVal oExitButton As Button)
    For Each oControl As Control In oParent.Controls
      If TypeOf oControl Is Button AndAlso oControl IsNot oExitButton Then oControl.Enabled = bEnable
      EnableButtonsIn(oControl, bEnable, oExitButton)
    Next
  End Sub
End Module
