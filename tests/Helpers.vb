Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Common.Client
Imports Ingr.SP3D.Common.Client.Services
Imports S3DObdazo

''' <summary>What the tests share: the example's model and the user's part in the program's forms.</summary>
Public Module Helpers
  Public ReadOnly Dir As String = AppDomain.CurrentDomain.BaseDirectory
  Private mFailure As Exception

  ''' <summary>Loads the example model afresh and drops what an earlier test stored.</summary>
  Public Sub LoadModel()
    RemoveHandler Application.ThreadException, AddressOf CommandError
    AddHandler Application.ThreadException, AddressOf CommandError
    ModelFile.Load(Path.Combine(Dir, "model.xml"))
    ClientServiceProvider.SelectSet.SelectedObjects.Clear()
    File.Delete(ModWitz.FullPath("ObdazoConfig.xml"))
  End Sub

  ''' <summary>As the host does: a command's error does not end the program.</summary>
  Public ReadOnly Errors As New List(Of String)
  Private Sub CommandError(ByVal sender As Object, ByVal e As Threading.ThreadExceptionEventArgs)
    Errors.Add(e.Exception.Message)
  End Sub

  Public Function Model(ByVal sName As String) As BusinessObject
    Return ModelFile.Objects.First(Function(o) o.Name = sName)
  End Function

  Public Function NewDir() As String
    Dim sDir As String = Path.Combine(Path.GetTempPath(), "obdazo-" & Guid.NewGuid().ToString("N"))
    Directory.CreateDirectory(sDir)
    Return sDir
  End Function

  ''' <summary>Runs the action on the first visible form of type T once it shows, as a user
  ''' would act; a failure in it is thrown again by Rethrow.</summary>
  Public Sub WhenShown(Of T As Form)(ByVal oAction As Action(Of T), Optional ByVal sTypeName As String = "")
    Dim oTimer As New Timer With {.Interval = 50}
    AddHandler oTimer.Tick, Sub()
                              oSeen.UnionWith(Application.OpenForms.Cast(Of Form)())
                              Dim oForm = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible AndAlso f.Enabled AndAlso f.GetType().Name.Contains(sTypeName))
                              If oForm Is Nothing OrElse InLoad() Then Exit Sub
                              oTimer.Stop()
                              Try
                                oAction(oForm)
                              Catch ex As Exception
                                If mFailure Is Nothing Then mFailure = ex
                                oForm.Close()
                              End Try
                            End Sub
    oTimer.Start()
  End Sub

  ''' <summary>True while a form's Load runs, which may hand events on through DoEvents.</summary>
  Private Function InLoad() As Boolean
    Return New StackTrace().GetFrames().Any(Function(oFrame) oFrame.GetMethod().Name = "OnLoad")
  End Function

  ''' <summary>Lets the messages run until the form is enabled again after a dialog above it ended.</summary>
  Public Sub WaitEnabled(ByVal oForm As Form)
    Dim dEnd As Date = Now.AddSeconds(10)
    Do Until oForm.Enabled OrElse Now > dEnd
      Application.DoEvents()
      Threading.Thread.Sleep(10)
    Loop
  End Sub

  ''' <summary>The forms the tests met, disposed after each test: Mono's finalizer fails on a form with an owner.</summary>
  Private ReadOnly oSeen As New HashSet(Of Form)
  Private ReadOnly oUiQueue As New System.Collections.Concurrent.BlockingCollection(Of Action)
  Private oUiThread As Threading.Thread

  ''' <summary>Runs a test on the one thread that all the tests' windows belong to, as in the host.</summary>
  Public Sub OnUiThread(ByVal oBody As Action)
    If oUiThread Is Nothing Then
      oUiThread = New Threading.Thread(Sub()
                                         For Each oAction In oUiQueue.GetConsumingEnumerable()
                                           oAction()
                                         Next
                                       End Sub) With {.IsBackground = True}
      oUiThread.SetApartmentState(Threading.ApartmentState.STA)
      oUiThread.Start()
    End If
    Dim oError As Exception = Nothing
    Using oDone As New Threading.ManualResetEventSlim
      oUiQueue.Add(Sub()
                     Try
                       oBody()
                     Catch ex As Exception
                       oError = ex
                     Finally
                       For Each oForm In oSeen.Concat(Application.OpenForms.Cast(Of Form)()).ToList()
                         oForm.Dispose()
                       Next
                       oSeen.Clear()
                       oDone.Set()
                     End Try
                   End Sub)
      oDone.Wait()
    End Using
    If oError IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(oError).Throw()
  End Sub

  Public Sub Rethrow()
    Dim ex As Exception = mFailure
    mFailure = Nothing
    If ex IsNot Nothing Then Throw New Exception("Failed in a form", ex)
  End Sub

  ''' <summary>Acts on frmWitz once it shows and leaves it by Exit, unless the action leaves it hidden.</summary>
  Public Sub OnForm(ByVal oAction As Action(Of frmWitz))
    WhenShown(Of frmWitz)(Sub(f)
                            oAction(f)
                            If Not f.Visible Then Exit Sub
                            f.TabControl1.SelectedTab = f.Export
                            f.btnExportExit.PerformClick()
                          End Sub)
  End Sub

  ''' <summary>Starts the command as the host does and acts on its form.</summary>
  Public Sub RunCommand(ByVal oAction As Action(Of frmWitz), Optional ByVal sArgument As String = "")
    OnForm(oAction)
    CommandManager.StartCommand(New Run, 0, sArgument)
    Rethrow()
  End Sub

  ''' <summary>The questions the program asked, in turn.</summary>
  Public ReadOnly Questions As New List(Of String)

  ''' <summary>Answers the program's next message boxes with these buttons, in turn.</summary>
  Public Sub Answer(ByVal ParamArray asButtons() As String)
    If asButtons.Length = 0 Then Exit Sub
    WhenShown(Of Form)(Sub(oBox)
                         Questions.Add(CStr(oBox.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oBox)))
                         Answer(asButtons.Skip(1).ToArray())
                         oBox.Controls.OfType(Of Button)().First(Function(b) b.Text = asButtons(0)).PerformClick()
                       End Sub, "MessageBox")
  End Sub

  Public Function Status(ByVal f As frmWitz) As String
    Return f.StatusStrip1.Items(0).Text
  End Function

  ''' <summary>Raises a control's event as the user's action does (OnMouseUp, OnDragDrop ...).</summary>
  Public Sub Raise(ByVal oControl As Control, ByVal sMethod As String, ByVal oArgs As EventArgs)
    oControl.GetType().GetMethod(sMethod, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oControl, {oArgs})
  End Sub

  Public Function Mouse(ByVal eButton As MouseButtons) As MouseEventArgs
    Return New MouseEventArgs(eButton, 1, 5, 5, 0)
  End Function

  ''' <summary>Files dropped onto a control, as the user drops them.</summary>
  Public Sub Drop(ByVal oControl As Control, ByVal ParamArray asFiles() As String)
    Raise(oControl, "OnDragDrop", New DragEventArgs(New DataObject(DataFormats.FileDrop, asFiles), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
  End Sub

  ''' <summary>In the SelectSystem dialog: chooses the system of that name (the one selected
  ''' before when Nothing) and presses OK.</summary>
  Public Function ChooseSystem(ByVal sName As String) As Action(Of SelectSystem)
    Return Sub(d)
             Dim oTree = d.Controls.OfType(Of TreeView)().First()
             If sName IsNot Nothing Then oTree.SelectedNode = FindNode(oTree.Nodes, sName)
             d.AcceptButton.PerformClick()
           End Sub
  End Function

  Public Function FindNode(ByVal oNodes As TreeNodeCollection, ByVal sText As String) As TreeNode
    For Each oNode As TreeNode In oNodes
      If oNode.Text = sText Then Return oNode
      Dim oFound As TreeNode = FindNode(oNode.Nodes, sText)
      If oFound IsNot Nothing Then Return oFound
    Next
    Return Nothing
  End Function

  ''' <summary>Chooses an entry of a node's context menu, as the click on the menu item does.</summary>
  Public Sub Menu(ByVal f As frmWitz, ByVal sHandler As String, ByVal oNode As TreeNode, ByVal sTag As String)
    Dim oFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
    GetType(frmWitz).GetField("mActiveNode", oFlags).SetValue(f, oNode)
    GetType(frmWitz).GetMethod(sHandler, oFlags).Invoke(f, {New ToolStripMenuItem With {.Tag = sTag}, EventArgs.Empty})
  End Sub

  ''' <summary>The file's lines with their runs of blanks folded, for comparing.</summary>
  Public Function Lines(ByVal sFile As String) As List(Of String)
    Return File.ReadAllLines(sFile).Select(Function(l) Text.RegularExpressions.Regex.Replace(l.Trim(), "\s+", " ")).ToList()
  End Function

  ''' <summary>Asserts that the expected lines stand in the file in this order.</summary>
  Public Sub AssertInOrder(ByVal lLines As List(Of String), ByVal ParamArray asExpected() As String)
    Dim i As Integer = 0
    For Each s In asExpected
      Dim iFound As Integer = lLines.IndexOf(s, i)
      Assert.True(iFound >= 0, "Missing or out of order: " & s)
      i = iFound + 1
    Next
  End Sub
End Module

''' <summary>A worksheet as a caller hands it to the log: late-bound Cells, Range and Find as a
''' spreadsheet's, keeping what the log writes.</summary>
Public Class Sheet
  Public ReadOnly Values As New Dictionary(Of String, SheetCell)

  Public Property Cells(ByVal iRow As Integer, ByVal iCol As Integer) As Object
    Get
      Dim sKey As String = iRow & "," & iCol
      If Not Values.ContainsKey(sKey) Then Values(sKey) = New SheetCell
      Return Values(sKey)
    End Get
    Set(ByVal value As Object)
      CType(Cells(iRow, iCol), SheetCell).Value = value
    End Set
  End Property

  Public ReadOnly Property Cells As Sheet
    Get
      Return Me
    End Get
  End Property

  ''' <summary>The last used cell; Nothing on an empty sheet.</summary>
  Public Function Find(ByVal oWhat As Object, Optional ByVal oAfter As Object = Nothing, Optional ByVal oLookIn As Object = Nothing,
                       Optional ByVal oLookAt As Object = Nothing, Optional ByVal oOrder As Object = Nothing, Optional ByVal oDirection As Object = Nothing) As Object
    Return Nothing
  End Function

  Public Function Range(ByVal sAddress As String) As Object
    Return Cells(1, 1)
  End Function
End Class

Public Class SheetCell
  Public Value As Object
  Public NumberFormat As Object
  Public ReadOnly Interior As New SheetInterior
  Public ReadOnly Property Text As String
    Get
      Return If(Value Is Nothing, "", CStr(Value))
    End Get
  End Property
End Class

Public Class SheetInterior
  Public Color As Object
End Class
