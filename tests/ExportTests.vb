Imports Ingr.SP3D.Common.Client
Imports Ingr.SP3D.Common.Client.Services
Imports S3DObdazo

''' <summary>
''' Tests of the export side of frmWitz. Each one runs on the shared UI thread and drives the form
''' as a user would. It judges the result by the status text, the tree nodes and the lines of the
''' written .fin files.
''' </summary>
Public Class ExportTests
  <Fact>
  Public Sub ExportWritesTheFileOfASupportWithTwoMembersAndComponents()
    OnUiThread(Sub()
      LoadModel()
      Dim sDir As String = NewDir()
      ' Selected before the command starts, S-2 is what the form lists, and the test expects it as
      ' trvExport.Nodes(0).
      ClientServiceProvider.SelectSet.SelectedObjects.Add(Model("S-2"))
      Dim sStatus As String = ""
      ' RunCommand arms the action first and then starts the command, so the action runs once
      ' frmWitz shows; afterwards the form is left by Exit, and any failure inside comes back
      ' through Rethrow.
      RunCommand(Sub(f)
                   f.txtExportDir.Text = sDir
                   f.btnExport.PerformClick()
                   ' Read inside the action, since the form is left as soon as the action returns.
                   sStatus = Status(f)
                   ' A written support's node is expected to lose its check mark, unlike a support
                   ' in error, which stays checked.
                   Assert.False(f.trvExport.Nodes(0).Checked)
                 End Sub)

      Assert.Equal("1 supports written.", sStatus)
      ' Lines folds runs of blanks, and AssertInOrder only needs each line after the one before,
      ' so padded columns and lines not named here do not matter. The file is named by the
      ' SUPPORTOBID without braces and hyphens. The nine BW2CP pairs form a 3 by 3 grid: X at
      ' 4950, 5000 and 5050 by Z at 3800, 3900 and 4000, each running in Y from -1000 to 1000.
      AssertInOrder(Lines(Path.Combine(sDir, "5A1E0000000040008000000000000102.fin")),
        "PROJNAME DemoPlant", "PIPENAME P-100-1", "NAME S-2", "LK_Typ Federhaenger", "LOAD-TYPE 2/4",
        "SUPPORTOBID {5A1E0000-0000-4000-8000-000000000102}", "END ASSEMBLY-DATA", "BEGIN LOC-PLAN",
        "UOM IN", "DIA 4.000", "POD 114.300", "INSULAT 50.000", "MEDTEMP 200.000",
        "PIPECENTERX 5000.000", "PIPECENTERY 0.000", "PIPECENTERZ 3000.000", "FLOWDIRECTION 1",
        "PIPEORIENT 1.000 0.000 0.000", "FORCE_ALL 12.4 CP",
        "Ba1X 5000.000", "Ba1Y 0.000", "Ba1Z 2500.000", "BS1 HEB160", "BK1 8", "BA1 0.000",
        "BW1Start 5000.000 -1000.000 2500.000", "BW1End 5000.000 1000.000 2500.000",
        "Ba2X 5000.000", "Ba2Y 0.000", "Ba2Z 3800.000", "BS2 IPE200", "BK2 2", "BA2 90.000",
        "BW2CP1Start 4950.000 -1000.000 3800.000", "BW2CP1End 4950.000 1000.000 3800.000",
        "BW2CP2Start 5000.000 -1000.000 3800.000", "BW2CP2End 5000.000 1000.000 3800.000",
        "BW2CP3Start 5050.000 -1000.000 3800.000", "BW2CP3End 5050.000 1000.000 3800.000",
        "BW2CP4Start 4950.000 -1000.000 3900.000", "BW2CP4End 4950.000 1000.000 3900.000",
        "BW2CP5Start 5000.000 -1000.000 3900.000", "BW2CP5End 5000.000 1000.000 3900.000",
        "BW2CP6Start 5050.000 -1000.000 3900.000", "BW2CP6End 5050.000 1000.000 3900.000",
        "BW2CP7Start 4950.000 -1000.000 4000.000", "BW2CP7End 4950.000 1000.000 4000.000",
        "BW2CP8Start 5000.000 -1000.000 4000.000", "BW2CP8End 5000.000 1000.000 4000.000",
        "BW2CP9Start 5050.000 -1000.000 4000.000", "BW2CP9End 5050.000 1000.000 4000.000",
        "LOADTYPE 2/4", "MAXFORCES 12.4 CP",
        "BEGIN PARTS-LIST", "COUNT 3", "PART 1 ; 1 ; ZMM 12 hex nut ;", "PART 2 ; 2 ; ZGM 12 threaded rod ;",
        "PART 3 ; 1 ; HZN 12.114 pipe clamp ;",
        "BEGIN CAD-OBJECTS-LIST", "COUNT 3", "OBJECT 1 ; 0 ; 4 ; 4", "OBJECT 2 ; 0 ; 3 ; 0", "OBJECT 3 ; 0 ; 3 ; 3")
    End Sub)
  End Sub

  <Fact>
  Public Sub OneMemberTakesTheNearestEdgeWithProjectionAndTheFootPointWithout()
    OnUiThread(Sub()
      LoadModel()
      ' A fresh MyParameters drops settings changed by earlier tests; the first export runs with
      ' its defaults, and the second differs only in having UseProjection turned off.
      gParameters = New ModWitz.MyParameters()
      Dim sFile As String = Path.Combine(NewDir(), "S-1.fin")
      Dim sError As String = ""
      ' The constructor itself writes the file, since the test reads it straight after without
      ' another call.
      Dim oWithProjection As New FinFileExport(Model("S-1"), sFile, New TreeNode, sError)
      AssertInOrder(Lines(sFile), "LOAD-TYPE 1/4", "Ba1X 2000.000", "Ba1Y 0.000", "Ba1Z 2500.000", "BS1 HEB200")
      gParameters.UseProjection = False
      ' This writes over the same file, so Lines sees only the second result; for S-1 both runs
      ' are expected to give the same Ba1 point, 2000 / 0 / 2500.
      Dim oWithout As New FinFileExport(Model("S-1"), sFile, New TreeNode, sError)
      AssertInOrder(Lines(sFile), "Ba1X 2000.000", "Ba1Y 0.000", "Ba1Z 2500.000")
      ' sError is checked only after both exports and is expected to be still empty.
      Assert.Equal("", sError)
    End Sub)
  End Sub

  <Fact>
  Public Sub ASupportWithoutPipeRunIsAnErrorAndTheDirectoryIsChecked()
    OnUiThread(Sub()
      LoadModel()
      Dim sDir As String = NewDir()
      ' S-4 is added first so that it is the node the assertions below inspect.
      ClientServiceProvider.SelectSet.SelectedObjects.Add(Model("S-4"))
      ClientServiceProvider.SelectSet.SelectedObjects.Add(Model("S-1"))
      Dim asStatus As New List(Of String)
      RunCommand(Sub(f)
                   ' The first press is made with the directory box empty.
                   f.btnExport.PerformClick()
                   asStatus.Add(Status(f))
                   ' This directory does not exist, and the expected message repeats the path with
                   ' a trailing backslash.
                   f.txtExportDir.Text = Path.Combine(sDir, "missing")
                   f.btnExport.PerformClick()
                   asStatus.Add(Status(f))
                   ' UseName names the file after the support instead of its object id, which is
                   ' why S-1.fin is expected.
                   f.FileNameCreation = frmWitz.FileNameCreationMode.UseName
                   f.txtExportDir.Text = sDir
                   f.btnExport.PerformClick()
                   asStatus.Add(Status(f))
                   Assert.Equal("Support does not has a Piperun", f.trvExport.Nodes(0).Nodes(0).Text)
                   Assert.Equal(Color.Red, f.trvExport.Nodes(0).Nodes(0).ForeColor)
                   Assert.True(f.trvExport.Nodes(0).Checked)
                 End Sub)

      ' Once a support fails, the status reports the error count rather than the written count,
      ' even though S-1 is written.
      Assert.Equal({"Select a directory first!", "Directory does not exist: " & Path.Combine(sDir, "missing") & "\", "1 Supports in error"}, asStatus)
      ' Only S-1.fin is expected, because the two refused presses wrote nothing and S-4 left no
      ' file.
      Assert.Equal({"S-1.fin"}, Directory.GetFiles(sDir).Select(Function(s) Path.GetFileName(s)))
    End Sub)
  End Sub

  <Fact>
  Public Sub SupportsComeFromASystemDepthFirstFromTheStoredStartSystemAndFromPicks()
    OnUiThread(Sub()
      LoadModel()
      Dim asListed As New List(Of String)
      RunCommand(Sub(f)
                   ' Each WhenShown answers one SelectSystem dialog: after the click, DemoPlant is
                   ' chosen by name; after the right mouse up on the same button, OK is simply
                   ' pressed, keeping the system chosen before.
                   WhenShown(ChooseSystem("DemoPlant"))
                   f.btnAddSystem.PerformClick()
                   WhenShown(ChooseSystem(Nothing))
                   Raise(f.btnAddSystem, "OnMouseUp", Mouse(MouseButtons.Right))
                   ' Both ways add the same system, yet the list holds each support only once.
                   asListed.AddRange(f.trvExport.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
                 End Sub)
      Assert.Equal({"S-1", "S-2", "S-3", "S-4"}, asListed)

      ' The list survives the restart of the command; the action records the count and presses
      ' btnAddSup before the picks below.
      OnForm(Sub(f)
               asListed.Add(CStr(f.trvExport.Nodes.Count))
               f.btnAddSup.PerformClick()
             End Sub)
      CommandManager.StartCommand(New Run, 0, "")
      OnForm(Sub(f)
               asListed.Add(CStr(f.trvExport.Nodes.Count))
               f.btnAddSup.PerformClick()
             End Sub)
      ' S-2 is already listed, so the next count is still 4.
      Assert.True(CommandManager.Pick(Model("S-2")))
      OnForm(Sub(f)
               asListed.Add(CStr(f.trvExport.Nodes.Count))
               ' The first remove takes all four checked nodes, and the second finds nothing
               ' checked.
               f.btnRemoveSup.PerformClick()
               asListed.Add(Status(f))
               f.btnRemoveSup.PerformClick()
               asListed.Add(Status(f))
             End Sub)
      ' The right button is expected to end the picking and bring the form back for the last
      ' action.
      CommandManager.MouseDown(GraphicViewManager.GraphicViewEventArgs.MouseButtons.Right)
      ' Nothing here goes through RunCommand, so failures inside the actions must be fetched
      ' explicitly.
      Rethrow()
      Assert.Equal({"S-1", "S-2", "S-3", "S-4", "4", "4", "4", "4 Files removed.", "No Node checked."}, asListed)
    End Sub)
  End Sub
  <Fact>
  Public Sub TheContextMenuHilitesZoomsWritesViewsAndRemoves()
    OnUiThread(Sub()
      LoadModel()
      Dim sDir As String = NewDir()
      Dim sEditor As String = Path.Combine(sDir, "editor.sh")
      ' The script copies its first argument to the same name with .viewed appended, so that copy
      ' proves which path viewfile handed over.
      File.WriteAllText(sEditor, "#!/bin/sh" & vbLf & "cp ""$1"" ""$1.viewed""" & vbLf)
      ' chmod must finish before the script is run as the editor.
      Diagnostics.Process.Start("chmod", "+x " & sEditor).WaitForExit()
      ClientServiceProvider.SelectSet.SelectedObjects.Add(Model("S-2"))
      Dim oCamera = ClientServiceProvider.GraphicViewMgr.ActiveView.Camera
      RunCommand(Sub(f)
                   Dim oNode As TreeNode = f.trvExport.Nodes(0)
                   f.txtExportDir.Text = sDir
                   ' Menu sets mActiveNode and calls the handler with a menu item tagged as the
                   ' entry, as a click does.
                   Menu(f, "menuChoiceExport", oNode, "hilite")
                   Assert.Contains(Model("S-2"), HiliterBase.Active.SelectMany(Function(h) h.HilitedObjects))
                   ClientServiceProvider.SelectSet.SelectedObjects.Clear()
                   Menu(f, "menuChoiceExport", oNode, "support")
                   Assert.Equal({Model("S-2")}, ClientServiceProvider.SelectSet.SelectedObjects)
                   ' The third argument is the number of decimal places compared.
                   Assert.Equal(4.84, oCamera.Low.X, 6)
                   Assert.Equal(4.1, oCamera.High.Z, 6)
                   Menu(f, "menuChoiceExport", oNode, "write")
                   Assert.Equal("File written.", Status(f))
                   ' This is set before viewfile, so that the entry starts the script.
                   gParameters.Editor = sEditor
                   Menu(f, "menuChoiceExport", oNode, "viewfile")
                   Menu(f, "menuChoiceExport", oNode, "remove")
                   Assert.Equal(0, f.trvExport.Nodes.Count)
                 End Sub)
      ' The pause gives the editor process time to write its copy before the check.
      Threading.Thread.Sleep(500)
      Assert.True(File.Exists(Path.Combine(sDir, "5A1E0000000040008000000000000102.fin.viewed")))
    End Sub)
  End Sub
End Class
