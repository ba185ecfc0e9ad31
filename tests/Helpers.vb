Imports Ingr.SP3D.Common.Middle.Services

''' <summary>What the tests share: the example's model and the user's part in the program's dialogs.</summary>
Public Module Helpers
  Public ReadOnly Dir As String = AppDomain.CurrentDomain.BaseDirectory

  ''' <summary>Loads the example model afresh and drops what an earlier test stored.</summary>
  Public Sub LoadModel()
    ModelFile.Load(Path.Combine(Dir, "model.xml"))
    Ingr.SP3D.Common.Client.Services.ClientServiceProvider.SelectSet.SelectedObjects.Clear()
    File.Delete(S3DObdazo.ModWitz.FullPath("ObdazoConfig.xml"))
  End Sub

  ''' <summary>Runs the action on the first open form of type T once it shows, as a user would act.</summary>
  Public Sub WhenShown(Of T As Form)(ByVal oAction As Action(Of T))
    Dim oTimer As New Timer With {.Interval = 50}
    AddHandler oTimer.Tick, Sub()
                              Dim oForm = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                              If oForm Is Nothing Then Exit Sub
                              oTimer.Stop()
                              oAction(oForm)
                            End Sub
    oTimer.Start()
  End Sub

  Public Function Find(Of T As Control)(ByVal oForm As Form, ByVal sName As String) As T
    Return CType(oForm.Controls.Find(sName, True).First(), T)
  End Function

  ''' <summary>Clicks a button of the form, as the user does.</summary>
  Public Sub Click(ByVal oForm As Form, ByVal sButton As String)
    Find(Of Button)(oForm, sButton).PerformClick()
  End Sub
End Module
