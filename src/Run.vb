Imports System.Windows.Forms
Imports Ingr.SP3D.Common.Client
Imports Ingr.SP3D.Common.Middle

''' <summary>
''' Step command with two steps: step 0 locates designed supports in the graphic view, and step 1
''' only shows the form. The form decides when step 0 is entered.
''' </summary>
Public Class Run
  Inherits BaseStepCommand

#Region "Fields"
  Private WithEvents myForm As New frmWitz
  Private WithEvents fLog As FrmLog
  Private mNode As TreeNode = Nothing
  Private mExport As Boolean
#End Region

#Region "Subs"
  Public Overrides Sub OnStart( _
      ByVal commandID As Integer, _
      ByVal argument As Object)

    WriteStatusBarMsg("Starting Evrotra Export/Import..")
    Application.DoEvents()

    Dim sDummy As String = ""

    ' The log is replaced on every start. Assigning it to the WithEvents field routes its status
    ' messages to the status bar.
    gFrmLog = New FrmLog(FrmLog.Media.Form)
    fLog = gFrmLog
    '---------------------------------------------------------------------
    'Get Parameters from argument or from xml-File
    '----------------------------------------------------------------------
    'If argument starts with <Parameters then is is valid XML
    'This can be the result of an installation or from a
    'regular expression if  plantsettings are changed
    Dim sxmlString As String = ""
    Try
      ' If the argument cannot be converted, the empty string is kept and only the XML file
      ' supplies the parameters.
      sxmlString = CType(argument, String)
    Catch ex As Exception
    End Try

    ' This must come after gFrmLog is replaced, because the constructor binds the log properties
    ' to the current gFrmLog.
    gParameters = New MyParameters(True)  ' 16.10.07 For compatibility remark
    'When transported to Documentation Client the last argument 
    'has to be omitted.

    'Note that a journal macro, when defined, 
    'overrides the xml-file.
    'When a journal macro is canceled
    'the xml-File takes over.
    If sxmlString = "1" Then sxmlString = ""
    If sxmlString <> "" Then gParameters.Values = sxmlString
    gParameters.ReadXMLFile(sDummy, FullPath(gParameters.ConfigFile), _
      "Configuration/Parameters", Nothing)
    ' The argument is applied again after reading the file, because reading would otherwise
    ' overwrite the argument's values.
    If sxmlString <> "" Then gParameters.Values = sxmlString

    '------------------------------------------------------------------
    'Identifying Views
    '*******************************************************************
    myForm.oView = Me.CurrentView
    'Define selection
    StepCount = 2

    Steps(0).Prompt = "Select Designed Support"
    Steps(0).UseStepHiliterForSelection = True
    Steps(0).HiliteSelected = True
    Steps(0).SelectHiliterColor = &HFFFFFF
    Steps(0).SelectHiliterWeight = 2.0
    Steps(0).LocateBehavior = StepDefinition.LocateBehaviors.LocateObjects
    Steps(0).StepFilter = New StepFilter()
    ' Only objects implementing IJHgrDesignSupport can be picked in step 0.
    Steps(0).StepFilter.AddInterface("IJHgrDesignSupport")

    Steps(1).Prompt = "Fill Form"

    Enabled = True
    ' Start at the form step, so nothing is located until the form raises SelectDesignedSupport.
    CurrentStepIndex = 1

    ' Modal, so OnStart does not return until the form is hidden or closed.
    myForm.ShowDialog()


  End Sub

  Public Overrides Sub OnSuspend()
    ' Called by the Command Mgr or by the object itself.
  End Sub
  Public Overrides Sub OnResume()
    ' Called by another command that does StopCommand()
  End Sub
  Protected Overrides Sub OnKeyUp(ByVal e As BaseGraphicCommand.KeyEventArgs)
    If e.KeyValue = Keys.Escape Then StopCommand()
  End Sub

  Public Overrides Sub OnStop()

    Try
      If myForm IsNot Nothing Then
        myForm.ClearHiliter()
        myForm.Close()
      End If
    Catch ex As Exception
      'An error when closing is generally and unimportant
    End Try
    ' Setting the WithEvents field to Nothing detaches its handlers, so no form events reach the
    ' command after stopping.
    myForm = Nothing

    '--------------------------------------
    'Writing parameter View file xml-file
    'Overwriting of Parameter view xml-File
    If gParameters Is Nothing Then Exit Sub
    Dim sDummy As String = ""
    gParameters.WriteXMLFile(sDummy, FullPath(gParameters.ConfigFile), True, _
        "Configuration/Parameters", False, Nothing)
    ' Cleared so that a second OnStop exits early and does not write the file again.
    gParameters = Nothing
  End Sub
  Private Sub myForm_SelectDesignedSupport( _
    ByVal oNode As TreeNode, _
    ByVal bExport As Boolean) Handles myForm.SelectDesignedSupport
    Try
      ' Switch to the locate step. The form is hidden so the user can pick in the view, and mNode
      ' and mExport decide where the pick goes.
      CurrentStepIndex = 0
      mNode = oNode
      mExport = bExport
      myForm.Hide()
    Catch ex As Exception
      gFrmLog.ExceptionHandler(ex, "")
    End Try  'Coming from Form

  End Sub
  Private Sub myForm_StopMe() Handles myForm.StopMe
    StopCommand()
  End Sub

  Protected Overrides Sub OnStepSelectionChanged(ByVal stepDef As StepDefinition, ByVal isSelected As Boolean, ByVal businessObj As Ingr.SP3D.Common.Middle.BusinessObject, ByVal position As Ingr.SP3D.Common.Middle.Position)

    Try

      If isSelected = True Then
        If mExport Then
          myForm.AddSupport(businessObj)
          ' Cleared so that every pick starts a fresh selection and is handled on its own.
          stepDef.SelectionInfos.Clear()
        Else
          myForm.AddSupportToNode(businessObj, mNode)
          stepDef.SelectionInfos.Clear()
        End If
        ' A single pick always returns to the form, so each locate cycle adds one support.
        returnToForm()
      End If

    Catch ex As Exception
      gFrmLog.ExceptionHandler(ex, "")
    End Try

  End Sub


  Private Sub myForm_TransformToScreen( _
    ByVal oPos As Position, _
    ByRef oPosOut As Position) Handles myForm.TransformToScreen


    ' Converts world coordinates into screen coordinates of the current view for the form, which
    ' gets the result through the ByRef argument.
    oPosOut = Me.XformWorldToScreen(Me.CurrentView, oPos)


  End Sub
  Protected Overrides Sub OnMouseDown( _
   ByVal view As Ingr.SP3D.Common.Client.Services.GraphicView, _
   ByVal e As Ingr.SP3D.Common.Client.Services.GraphicViewManager.GraphicViewEventArgs, _
   ByVal position As Position _
  )

    If e.Button = Ingr.SP3D.Common.Client.Services.GraphicViewManager.GraphicViewEventArgs.MouseButtons.Right Then
      returnToForm()
    End If
  End Sub

  Protected Overrides Sub OnKeyDown(ByVal e As Ingr.SP3D.Common.Client.BaseGraphicCommand.KeyEventArgs)
    ' The same key that OnKeyUp uses to stop the command.
    If e.KeyValue = Keys.Escape Then
      returnToForm()
    End If
  End Sub
  Private Sub returnToForm()
    ' Cleared so an import node from an earlier request is never reused. The form must raise
    ' SelectDesignedSupport again to set it.
    mNode = Nothing
    myForm.ShowDialog()
  End Sub
  Private Sub fLog_DisplayStatusbar(ByVal sMsg As String) Handles fLog.DisplayStatusbar
    WriteStatusBarMsg(sMsg)
  End Sub
#End Region

#Region "Properties"
#End Region

#Region "Functions"
#End Region
End Class
