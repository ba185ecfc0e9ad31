' Example host: does SP3D's part for the S3DObdazo command on the SP3D stand-in. It loads a model
' file, shows its objects in a list standing for SP3D's graphic view and select set, and starts
' S3DObdazo.Run as SP3D's command manager does. While the command locates, a double click on an
' object is the pick, a right click the right mouse button, and Esc the Escape key.
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Common.Client
Imports Ingr.SP3D.Common.Client.Services

''' <summary>
''' Main window of the host. It rebuilds its list from the model file only after a watched event has
''' set mDirty and the timer ticks. While CommandManager.Locating is true, it hands double clicks,
''' right clicks and keys to the command.
''' </summary>
Public Class Host
  Inherits Form

  Private WithEvents lstModel As New ListView
  Private WithEvents btnRun As New Button
  Private WithEvents tmrRefresh As New Timer
  Private lblView As New Label
  Private lblStatus As New Label
  ''' <summary>
  ''' Holds the second command-line argument, or empty when there is none. It is passed unchanged to
  ''' every command that the button starts.
  ''' </summary>
  Private mArgument As String = ""
  ''' <summary>
  ''' Starts True so that the first timer tick fills the list. SetDirty sets it, and only
  ''' tmrRefresh_Tick clears it.
  ''' </summary>
  Private mDirty As Boolean = True
  ''' <summary>
  ''' True while the tick rebuilds the list, so that setting Selected on the new items does not
  ''' write back to the select set through SelectedIndexChanged.
  ''' </summary>
  Private mUpdating As Boolean

  <STAThread>
  Public Shared Sub Main(args As String())
    Application.EnableVisualStyles()
    ' A missing or empty first argument falls back to model.xml beside the executable. The model
    ' is loaded before the form is built because New reads PlantName.
    Dim sModel As String = If(args.Length > 0 AndAlso args(0).Length > 0, args(0), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "model.xml"))
    ModelFile.Load(sModel)
    Dim oHost As New Host With {.mArgument = If(args.Length > 1, args(1), "")}
    Application.Run(oHost)
  End Sub

  Public Sub New()
    Text = "SP3D stand-in - " & ModelFile.PlantName
    ClientSize = New Size(900, 560)
    btnRun.SetBounds(8, 8, 220, 30)
    btnRun.Text = "Run S3DObdazo"
    lblView.SetBounds(240, 8, 650, 30)
    lblView.TextAlign = ContentAlignment.MiddleLeft
    lstModel.SetBounds(8, 46, 884, 470)
    lstModel.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
    lstModel.View = View.Details
    lstModel.FullRowSelect = True
    lstModel.HideSelection = False
    ' Each entry is a header and a width in pixels, so "Where|300" adds a column titled Where that
    ' is 300 pixels wide.
    For Each s In {"Name|220", "Type|150", "Where|300", "ObjectID|210"}
      lstModel.Columns.Add(s.Split("|"c)(0), CInt(s.Split("|"c)(1)))
    Next
    lblStatus.SetBounds(8, 524, 884, 28)
    lblStatus.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
    lblStatus.BorderStyle = BorderStyle.Fixed3D
    lblStatus.TextAlign = ContentAlignment.MiddleLeft
    Controls.AddRange(New Control() {btnRun, lblView, lstModel, lblStatus})
    AddHandler ModelFile.Changed, AddressOf SetDirty
    AddHandler ClientServiceProvider.SelectSet.SelectedObjects.Changed, AddressOf SetDirty
    AddHandler ClientServiceProvider.ViewChanged, AddressOf SetDirty
    ' This attaches to the camera of the view that is active now. A view made active later is not
    ' watched by this handler.
    AddHandler ClientServiceProvider.GraphicViewMgr.ActiveView.Camera.Changed, AddressOf SetDirty
    AddHandler Application.ThreadException, Sub(s, e) ShowStatus("Command error: " & e.Exception.Message)
    AddHandler CommandManager.StatusMessage, Sub(s) ShowStatus(s)
    ' Prompts reach the status bar only while the current step locates. The mouse and key hints
    ' are appended to them.
    AddHandler CommandManager.PromptChanged, Sub(s) If CommandManager.Locating Then ShowStatus(s & " (double click: pick, right click or Esc: back)")
    AddHandler CommandManager.CommandStopped, Sub() ShowStatus("Command stopped.")
    ' Bursts of change events within 300 ms are folded into a single rebuild on the next tick.
    tmrRefresh.Interval = 300
    tmrRefresh.Start()
  End Sub

  Private Sub SetDirty()
    mDirty = True
  End Sub

  Private Sub ShowStatus(sText As String)
    lblStatus.Text = sText
    lblStatus.Refresh()
  End Sub

  Private Sub btnRun_Click(sender As Object, e As EventArgs) Handles btnRun.Click
    ' Each click starts a new command object with command ID 0. StartCommand makes it the active
    ' command in place of any earlier one.
    CommandManager.StartCommand(New S3DObdazo.Run, 0, mArgument)
  End Sub


  ''' <summary>
  ''' Chooses the text for the Where column by runtime type: the first Case whose TypeOf test holds
  ''' wins. Any other type gives an empty string.
  ''' </summary>
  Private Shared Function Describe(oBo As BusinessObject) As String
    Select Case True
      Case TypeOf oBo Is Ingr.SP3D.Support.Middle.DesignSupport
        Dim s As Ingr.SP3D.Support.Middle.DesignSupport = oBo
        Return "at " & s.SupportPosition.ToString() & ", " & s.AssemblyChildren.Count & " components"
      Case TypeOf oBo Is Ingr.SP3D.Support.Middle.SupportComponent
        Dim c As Ingr.SP3D.Support.Middle.SupportComponent = oBo
        Return c.BOMDescription & " at " & c.Origin.ToString()
      Case TypeOf oBo Is Ingr.SP3D.Route.Middle.RouteFeature
        Dim f As Ingr.SP3D.Route.Middle.RouteFeature = oBo
        Return f.StartLocation.ToString() & " - " & f.EndLocation.ToString()
      Case TypeOf oBo Is Ingr.SP3D.Structure.Middle.MemberPart
        Dim m As Ingr.SP3D.Structure.Middle.MemberPart = oBo
        Return m.SectionName & " " & m.StartPoint.ToString() & " - " & m.EndPoint.ToString()
    End Select
    Return ""
  End Function

  ''' <summary>Shows the model's objects, the select set, what is hilited and the camera's range.</summary>
  Private Sub tmrRefresh_Tick(sender As Object, e As EventArgs) Handles tmrRefresh.Tick
    ' A tick with nothing changed since the last rebuild does no work.
    If Not mDirty Then Exit Sub
    ' Cleared before the rebuild, so a change raised during it sets the flag again and causes one
    ' more rebuild on a later tick.
    mDirty = False
    mUpdating = True
    ' Flattens the objects of all active hiliters. An object hilited by two hiliters is listed
    ' twice in the view label.
    Dim oHilited = HiliterBase.Active.SelectMany(Function(h) h.HilitedObjects).ToList()
    Dim oSelected = ClientServiceProvider.SelectSet.SelectedObjects
    lstModel.BeginUpdate()
    ' The whole list is rebuilt, so each item's selection is taken again from the select set
    ' rather than kept from before.
    lstModel.Items.Clear()
    For Each oBo In ModelFile.Objects.Where(Function(o) Not IsDeleted(o))
      Dim oItem = lstModel.Items.Add(oBo.ToString())
      oItem.SubItems.AddRange({oBo.GetType().Name, Describe(oBo), oBo.ObjectID})
      ' The object is kept on its item so that selection changes and double clicks can map the
      ' item back to it.
      oItem.Tag = oBo
      oItem.Selected = oSelected.Contains(oBo)
      If oHilited.Contains(oBo) Then
        oItem.BackColor = Color.Gold
        ' The star is part of the item text, so the message from the double click handler includes
        ' it.
        oItem.Text = "* " & oItem.Text
      End If
    Next
    lstModel.EndUpdate()
    Dim c = ClientServiceProvider.GraphicViewMgr.ActiveView.Camera
    lblView.Text = "View range: " & c.Low.ToString() & " - " & c.High.ToString() & "    Hilited: " &
      String.Join(", ", oHilited.Select(Function(o) o.ToString()))
    mUpdating = False
  End Sub

  ''' <summary>
  ''' Treats an object as deleted when ToString throws InvalidOperationException. Any other
  ''' exception is passed on to the caller.
  ''' </summary>
  Private Shared Function IsDeleted(oBo As BusinessObject) As Boolean
    Try
      oBo.ToString()
      Return False
    Catch ex As InvalidOperationException
      Return True
    End Try
  End Function

  Private Sub lstModel_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstModel.SelectedIndexChanged
    ' During a locate step a click in the list is a pick candidate, not a selection, so the select
    ' set is left alone.
    If mUpdating OrElse CommandManager.Locating Then Exit Sub
    Dim oSet = ClientServiceProvider.SelectSet.SelectedObjects
    ' Detached so that these Clear and Add calls do not mark the list dirty and rebuild it from
    ' the set being changed here.
    RemoveHandler oSet.Changed, AddressOf SetDirty
    oSet.Clear()
    For Each oItem As ListViewItem In lstModel.SelectedItems
      oSet.Add(oItem.Tag)
    Next
    AddHandler oSet.Changed, AddressOf SetDirty
  End Sub

  Private Sub lstModel_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles lstModel.MouseDoubleClick
    ' Gives Nothing when the double click lands on empty list area, and the click is then ignored.
    Dim oItem = lstModel.GetItemAt(e.X, e.Y)
    If oItem Is Nothing OrElse Not CommandManager.Locating Then Exit Sub
    ' Pick gives False when the command is not locating or the current step's filter rejects the
    ' object.
    If Not CommandManager.Pick(oItem.Tag) Then ShowStatus(oItem.Text & " cannot be picked in this step.")
  End Sub

  Private Sub lstModel_MouseDown(sender As Object, e As MouseEventArgs) Handles lstModel.MouseDown
    If e.Button = MouseButtons.Right AndAlso CommandManager.Locating Then
      ' Only the right button is handed on; left and middle clicks reach the command only as
      ' double click picks.
      CommandManager.MouseDown(GraphicViewManager.GraphicViewEventArgs.MouseButtons.Right)
      End If
  End Sub

  Private Sub lstModel_KeyDown(sender As Object, e As KeyEventArgs) Handles lstModel.KeyDown
    ' Passes the Windows Forms key code as an integer, so Esc arrives as 27. Keys are forwarded
    ' only while locating.
    If CommandManager.Locating Then CommandManager.Key(e.KeyValue, True)
  End Sub

  Private Sub lstModel_KeyUp(sender As Object, e As KeyEventArgs) Handles lstModel.KeyUp
    If CommandManager.Locating Then CommandManager.Key(e.KeyValue, False)
  End Sub
End Class
