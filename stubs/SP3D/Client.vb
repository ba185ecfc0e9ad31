' Stand-in for the SP3D API (Ingr.SP3D.Common.Client and .Services): the host CAD system cannot
' be had here. The command base classes and client services keep what the program sets; the
' host program (example/) shows it and hands picks, mouse buttons and keys to the command through
' CommandManager.
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Common.Client.Services

Namespace Ingr.SP3D.Common.Client

  Public Class BaseGraphicCommand
    Public Class KeyEventArgs
      Public ReadOnly KeyValue As Integer
      Public Sub New(iKeyValue As Integer)
        KeyValue = iKeyValue
      End Sub
    End Class
  End Class

  Public Class StepFilter
    Public ReadOnly Interfaces As New List(Of String)
    Public Sub AddInterface(sInterface As String)
      Interfaces.Add(sInterface)
    End Sub
    ''' <summary>True when the object supports one of the filter's interfaces (or there are none).</summary>
    Public Function Passes(oBo As BusinessObject) As Boolean
      Return Interfaces.Count = 0 OrElse Interfaces.Any(Function(s) oBo.SupportsInterface(s))
    End Function
  End Class

  Public Class StepDefinition
    Public Enum LocateBehaviors
      LocateObjects = 1
      LocateNothing = 2
    End Enum
    Public Prompt As String = ""
    Public UseStepHiliterForSelection, HiliteSelected As Boolean
    Public SelectHiliterColor As Integer
    Public SelectHiliterWeight As Double
    Public LocateBehavior As LocateBehaviors
    Public StepFilter As StepFilter
    Public ReadOnly SelectionInfos As New List(Of BusinessObject)
  End Class

  Public Class BaseStepCommand
    Inherits BaseGraphicCommand
    Private mSteps As New List(Of StepDefinition)
    Private mCurrent As Integer
    Public Enabled As Boolean

    Public Property StepCount As Integer
      Get
        Return mSteps.Count
      End Get
      Set(value As Integer)
        Do While mSteps.Count < value
          mSteps.Add(New StepDefinition)
        Loop
      End Set
    End Property

    Public ReadOnly Property Steps(i As Integer) As StepDefinition
      Get
        Return mSteps(i)
      End Get
    End Property

    ''' <summary>The host shows the prompt of the current step.</summary>
    Public Property CurrentStepIndex As Integer
      Get
        Return mCurrent
      End Get
      Set(value As Integer)
        mCurrent = value
        CommandManager.Prompt(mSteps(value).Prompt)
      End Set
    End Property

    Public ReadOnly Property CurrentView As GraphicView
      Get
        Return ClientServiceProvider.GraphicViewMgr.ActiveView
      End Get
    End Property

    Public Overridable Sub OnStart(commandID As Integer, argument As Object)
    End Sub
    Public Overridable Sub OnSuspend()
    End Sub
    Public Overridable Sub OnResume()
    End Sub
    Public Overridable Sub OnStop()
    End Sub
    Protected Overridable Sub OnKeyUp(e As KeyEventArgs)
    End Sub
    Protected Overridable Sub OnKeyDown(e As KeyEventArgs)
    End Sub
    Protected Overridable Sub OnMouseDown(view As GraphicView, e As GraphicViewManager.GraphicViewEventArgs, position As Position)
    End Sub
    Protected Overridable Sub OnStepSelectionChanged(stepDef As StepDefinition, isSelected As Boolean, businessObj As BusinessObject, position As Position)
    End Sub

    ''' <summary>Calls OnStop and tells the host that the command has ended.</summary>
    Public Sub StopCommand()
      OnStop()
      CommandManager.Stopped(Me)
    End Sub

    Public Sub WriteStatusBarMsg(sMsg As String)
      CommandManager.Status(sMsg)
    End Sub

    ''' <summary>World to screen for a plan view: the camera's range fills a 1000 by 1000 screen.</summary>
    Public Function XformWorldToScreen(oView As GraphicView, oPos As Position) As Position
      Dim c = oView.Camera
      Dim dScale = 1000 / Math.Max(Math.Max(c.High.X - c.Low.X, c.High.Y - c.Low.Y), 0.001)
      Return New Position((oPos.X - c.Low.X) * dScale, (c.High.Y - oPos.Y) * dScale, 0)
    End Function

    Friend Sub Pick(oBo As BusinessObject, oPos As Position)
      Dim oStep = mSteps(mCurrent)
      oStep.SelectionInfos.Add(oBo)
      OnStepSelectionChanged(oStep, True, oBo, oPos)
    End Sub
    Friend Sub MouseDown(eButton As GraphicViewManager.GraphicViewEventArgs.MouseButtons)
      OnMouseDown(CurrentView, New GraphicViewManager.GraphicViewEventArgs(eButton), New Position)
    End Sub
    Friend Sub Key(iKey As Integer, bDown As Boolean)
      If bDown Then OnKeyDown(New KeyEventArgs(iKey)) Else OnKeyUp(New KeyEventArgs(iKey))
    End Sub
  End Class

  ''' <summary>The host's side of the command manager: starts a command, hands it the user's picks,
  ''' mouse buttons and keys, and tells the host what the command shows.</summary>
  Public NotInheritable Class CommandManager
    Public Shared ActiveCommand As BaseStepCommand
    Public Shared Event StatusMessage(sMsg As String)
    Public Shared Event PromptChanged(sPrompt As String)
    Public Shared Event CommandStopped()

    <ThreadStatic> Private Shared oEnabler As System.Windows.Forms.Timer

    Public Shared Sub StartCommand(oCommand As BaseStepCommand, commandID As Integer, argument As Object)
      ActiveCommand = oCommand
      If oEnabler Is Nothing Then
        oEnabler = New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler oEnabler.Tick, AddressOf EnableTopForms
        oEnabler.Start()
      End If
      oCommand.OnStart(commandID, argument)
    End Sub

    ''' <summary>True while the active command waits at a locate step.</summary>
    Public Shared ReadOnly Property Locating As Boolean
      Get
        If ActiveCommand Is Nothing OrElse ActiveCommand.StepCount = 0 Then Return False
        Return ActiveCommand.Steps(ActiveCommand.CurrentStepIndex).LocateBehavior = StepDefinition.LocateBehaviors.LocateObjects
      End Get
    End Property

    ''' <summary>A pick in the view: handed on when the command locates and the object passes the
    ''' step's filter.</summary>
    Public Shared Function Pick(oBo As BusinessObject) As Boolean
      If Not Locating Then Return False
      Dim oFilter = ActiveCommand.Steps(ActiveCommand.CurrentStepIndex).StepFilter
      If oFilter IsNot Nothing AndAlso Not oFilter.Passes(oBo) Then Return False
      ActiveCommand.Pick(oBo, New Position)
      Return True
    End Function

    Public Shared Sub MouseDown(eButton As GraphicViewManager.GraphicViewEventArgs.MouseButtons)
      If ActiveCommand IsNot Nothing Then ActiveCommand.MouseDown(eButton)
    End Sub

    Public Shared Sub Key(iKey As Integer, bDown As Boolean)
      If ActiveCommand IsNot Nothing Then ActiveCommand.Key(iKey, bDown)
    End Sub

    ''' <summary>Mono leaves a form disabled when a modal dialog above it ends by hiding itself:
    ''' the topmost visible modal form, or every visible form when none is modal, is enabled.</summary>
    Private Shared Sub EnableTopForms(sender As Object, e As EventArgs)
      Dim oForms = System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().Where(Function(f) f.Visible).ToList()
      Dim oTop = oForms.LastOrDefault(Function(f) f.Modal)
      For Each f In oForms.Where(Function(o) Not o.Enabled AndAlso (oTop Is Nothing OrElse o Is oTop))
        f.Enabled = True
      Next
    End Sub

    Friend Shared Sub Status(sMsg As String)
      RaiseEvent StatusMessage(sMsg)
    End Sub
    Friend Shared Sub Prompt(sPrompt As String)
      RaiseEvent PromptChanged(sPrompt)
    End Sub
    Friend Shared Sub Stopped(oCommand As BaseStepCommand)
      If ActiveCommand Is oCommand Then ActiveCommand = Nothing
      RaiseEvent CommandStopped()
    End Sub
  End Class
End Namespace

Namespace Ingr.SP3D.Common.Client.Services

  Public Class SelectSet
    Public ReadOnly SelectedObjects As New BOCollection
  End Class

  Public Class TransactionManager
    Public Sub Commit(sName As String)
      ModelFile.Commit()
    End Sub
    Public Sub Abort()
      ModelFile.Abort()
    End Sub
    Public Sub Compute()
    End Sub
  End Class

  Public Class WorkingSet
    Public ReadOnly Property ActiveConnection As SP3DConnection
      Get
        Return MiddleServiceProvider.SiteMgr.ActiveSite.ActivePlant.PlantModel
      End Get
    End Property
  End Class

  ''' <summary>Keeps the range that the program zooms to; the host shows it.</summary>
  Public Class Camera
    Public Low As New Position(-10, -10, -10), High As New Position(10, 10, 10)
    Public Event Changed()
    Public Sub ZoomToWorldRange(oLow As Position, oHigh As Position)
      Low = New Position(oLow)
      High = New Position(oHigh)
      RaiseEvent Changed()
    End Sub
    ''' <summary>A factor below 1 widens the view around its centre, above 1 narrows it.</summary>
    Public Sub Zoom(dFactor As Double)
      Dim c As New Position((Low.X + High.X) / 2, (Low.Y + High.Y) / 2, (Low.Z + High.Z) / 2)
      Dim h As Vector = High.Subtract(c)
      h.Length = h.Length / dFactor
      High = c.Offset(h)
      h.Length = -h.Length
      Low = c.Offset(h)
      RaiseEvent Changed()
    End Sub
  End Class

  Public Class GraphicView
    Public ReadOnly Camera As New Camera
  End Class

  Public Class GraphicViewManager
    Public ReadOnly ActiveView As New GraphicView
    Public Class GraphicViewEventArgs
      Public Enum MouseButtons
        Left = 1
        Right = 2
        Middle = 4
      End Enum
      Public ReadOnly Button As MouseButtons
      Public Sub New(eButton As MouseButtons)
        Button = eButton
      End Sub
    End Class
  End Class

  Public Class HiliterBase
    Public Enum HiliterLinePattern
      TrueSolid = 0
      Dashed = 1
      Dotted = 2
    End Enum
    ''' <summary>The hiliters whose objects the host shows hilited.</summary>
    Public Shared ReadOnly Active As New List(Of HiliterBase)
    Public Color As Integer
    Public LinePattern As HiliterLinePattern
    Public Weight As Double
    Public ReadOnly HilitedObjects As New BOCollection
    Public Sub New()
      Active.Add(Me)
      AddHandler HilitedObjects.Changed, AddressOf ClientServiceProvider.RaiseViewChanged
    End Sub
  End Class

  Public Class GraphicViewHiliter
    Inherits HiliterBase
  End Class

  ''' <summary>SP3D's session preferences: values kept for the session.</summary>
  Public Class Preferences
    Private ReadOnly mValues As New Dictionary(Of String, Object)
    Private Function GetValue(sKey As String, oDefault As Object) As Object
      Dim o As Object = Nothing
      Return If(mValues.TryGetValue(sKey, o), o, oDefault)
    End Function
    Public Function GetStringValue(sKey As String, sDefault As String) As String
      Return CStr(GetValue(sKey, sDefault))
    End Function
    Public Function GetIntegerValue(sKey As String, iDefault As Integer) As Integer
      Return CInt(GetValue(sKey, iDefault))
    End Function
    Public Function GetBooleanValue(sKey As String, bDefault As Boolean) As Boolean
      Return CBool(GetValue(sKey, bDefault))
    End Function
    Public Function GetDoubleValue(sKey As String, dDefault As Double) As Double
      Return CDbl(GetValue(sKey, dDefault))
    End Function
    Public Sub SetValue(sKey As String, oValue As Object)
      mValues(sKey) = oValue
    End Sub
  End Class

  Public NotInheritable Class ClientServiceProvider
    Public Shared ReadOnly SelectSet As New SelectSet
    Public Shared ReadOnly TransactionMgr As New TransactionManager
    Public Shared ReadOnly WorkingSet As New WorkingSet
    Public Shared ReadOnly GraphicViewMgr As New GraphicViewManager
    Public Shared ReadOnly Preferences As New Preferences
    ''' <summary>Raised when the hilited objects change; the host shows them.</summary>
    Public Shared Event ViewChanged()
    Friend Shared Sub RaiseViewChanged()
      RaiseEvent ViewChanged()
    End Sub
  End Class
End Namespace
