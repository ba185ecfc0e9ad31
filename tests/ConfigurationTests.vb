Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Common.Client
Imports Ingr.SP3D.Common.Client.Services
Imports Ingr.SP3D.Support.Middle
Imports S3DObdazo

Public Class ConfigurationTests
  ''' <summary>
  ''' The selection is cleared first so that only the named row is selected. Items(sName) looks the
  ''' row up by its key, so an unknown name gives Nothing and setting Selected then throws.
  ''' </summary>
  Private Shared Sub SelectRow(ByVal p As frmParameter, ByVal sName As String)
    p.lstParams.SelectedItems.Clear()
    p.lstParams.Items(sName).Selected = True
  End Sub

  ''' <summary>Edits the selected row in the edit dialog, as the user does.</summary>
  Private Shared Sub EditRow(ByVal p As frmParameter, ByVal sName As String, ByVal oEdit As Action(Of frmParamsEdit2))
    ' The handler is registered before the Edit click because the click opens the dialog, and the
    ' caller's next step waits for WaitEnabled(p).
    SelectRow(p, sName)
    WhenShown(oEdit)
    p.btnEdit.PerformClick()
    WaitEnabled(p)
  End Sub

  ''' <summary>
  ''' Runs two command sessions in a row, so that values saved in the first one must still be there
  ''' when the second one starts.
  ''' </summary>
  <Fact>
  Public Sub TheEditorAppliesValuesToTheirOwnersAndTheyLastIntoTheNextStart()
    OnUiThread(Sub()
      LoadModel()
      ' Questions is emptied so that the count and index checks at the end only see questions from
      ' this test.
      Questions.Clear()
      Dim asSeen As New List(Of String)
      RunCommand(Sub(f)
                   f.TabControl1.SelectedTab = f.TabConfig
                   WhenShown(Of frmParameter)(Sub(p)
                                                SelectRow(p, "RemoveOldComponents")
                                                Raise(p.lstParams, "OnDoubleClick", EventArgs.Empty)
                                                ' "abc" is rejected with a question that the
                                                ' prepared OK answers, and the dialog stays open for
                                                ' the second OK. "7" is then accepted, which is why
                                                ' CommitIntervall reads 7 later and why Questions(0)
                                                ' is this rejection.
                                                EditRow(p, "CommitIntervall", Sub(e)
                                                                                e.txtBox1.Text = "abc"
                                                                                Answer("OK")
                                                                                e.btnOK.PerformClick()
                                                                                e.txtBox1.Text = "7"
                                                                                e.btnOK.PerformClick()
                                                                              End Sub)
                                                EditRow(p, "ErrorLevel", Sub(e)
                                                                           ' The choices offered for the level are recorded
                                                                           ' here and must equal FrmLog.ErrorLevelNames joined
                                                                           ' with "|", the first expected entry.
                                                                           asSeen.Add(String.Join("|", e.cmbBox1.Items.Cast(Of String)))
                                                                           e.cmbBox1.Text = "Debug"
                                                                           e.btnOK.PerformClick()
                                                                         End Sub)
                                                EditRow(p, "LogPath", Sub(e)
                                                                        ' The file dialog found by the name "DialogForm" is
                                                                        ' cancelled and then the edit is cancelled too, so
                                                                        ' LogPath is left alone. No check below reads it.
                                                                        WhenShown(Of Form)(Sub(d) d.Controls.OfType(Of Button)().First(Function(b) b.Text = "Cancel").PerformClick(), "DialogForm")
                                                                        e.btnSelectFile.PerformClick()
                                                                        e.btnCancel.PerformClick()
                                                                      End Sub)
                                                ' This answer is for the question raised by Save,
                                                ' the second and last one, which must start with
                                                ' "Some Properties are changed.".
                                                Answer("OK")
                                                p.btnSave.PerformClick()
                                                p.btnApply.PerformClick()
                                                ' Read after Apply, so "True 7 Debug" shows that the
                                                ' row toggled at the start, the edited interval and
                                                ' the log level have all reached the main form and
                                                ' the log.
                                                asSeen.Add(f.ChkRemoveOld.Checked & " " & f.CommitIntervall & " " & gFrmLog.ErrorLevel)
                                                p.btnOk.PerformClick()
                                              End Sub)
                   ' This click opens the parameter form, which runs the handler registered just
                   ' above.
                   f.btnEditConfig.PerformClick()
                   WaitEnabled(f)
                   ' In the second session the row is toggled and then Cancel is pressed. The
                   ' "True" recorded below shows that the toggle was dropped, and the question
                   ' count of 2 shows that this Cancel asked nothing.
                   WhenShown(Of frmParameter)(Sub(p)
                                                SelectRow(p, "RemoveOldComponents")
                                                Raise(p.lstParams, "OnDoubleClick", EventArgs.Empty)
                                                p.btnCancel.PerformClick()
                                              End Sub)
                   Raise(f.StatusStrip1, "OnMouseDoubleClick", Mouse(MouseButtons.Right))
                   WaitEnabled(f)
                   asSeen.Add(CStr(f.ChkRemoveOld.Checked))
                 End Sub)
      ' A fresh command start reads "True 7", so the values written by Save survive into the next
      ' start.
      RunCommand(Sub(f) asSeen.Add(f.ChkRemoveOld.Checked & " " & f.CommitIntervall))

      Assert.Equal({FrmLog.ErrorLevelNames("|"), "True 7 Debug", "True", "True 7"}, asSeen)
      Assert.Equal(2, Questions.Count)
      Assert.StartsWith("Some Properties are changed.", Questions(1))
    End Sub)
  End Sub

  <Fact>
  Public Sub TheEditDialogChangesUnitsOnlyOnOkAndKeepsDecimalPlacesThatAreNoNumber()
    OnUiThread(Sub()
      Dim p As New ModWitz.MyParameters()
      Dim oEpsilon As frmParameter.lParameter = Nothing
      p.TryGetValue("Epsilon", oEpsilon)
      Dim oUnit As New frmParameter.Sp3dUnit(UnitType.Distance) With {.iPrimaryUnit = UnitName.DISTANCE_METER, .iDecimalPlaces = 3}
      Dim sMsg As String = "", sNew As String = ""
      ' Millimetre is picked and then Cancel is pressed, so oUnit must still hold metre
      ' afterwards.
      WhenShown(Of frmParamsEdit2)(Sub(e)
                                     e.cmbPrimary.SelectedIndex = e.cmbPrimary.Items.IndexOf("DISTANCE_MILLIMETER")
                                     e.btnCancel.PerformClick()
                                   End Sub)
      Dim iCancel As Integer = New frmParamsEdit2().Edit(sMsg, oEpsilon, "0.005", sNew, oUnit)
      ' "-" is not a number, so OK must keep the 3 decimal places instead of failing, and the unit
      ' stays metre because this dialog does not change it.
      WhenShown(Of frmParamsEdit2)(Sub(e)
                                     e.txtDecimalPlaces.Text = "-"
                                     e.btnOK.PerformClick()
                                   End Sub)
      Dim iOk As Integer = New frmParamsEdit2().Edit(sMsg, oEpsilon, "0.005", sNew, oUnit)
      Rethrow()
      ' Edit returns 0 after Cancel and after OK alike.
      Assert.Equal({0, 0}, {iCancel, iOk})
      ' The expected decimal places are 3S because the elements are compared as boxed values,
      ' where a Short 3 does not equal an Integer 3. The values are boxed with CObj so that the
      ' enum and the Short can share one array.
      Assert.Equal({CObj(UnitName.DISTANCE_METER), 3S}, {CObj(oUnit.iPrimaryUnit), oUnit.iDecimalPlaces})
    End Sub)
  End Sub

  <Fact>
  Public Sub TheTestTabPlacesASupportEveryHalfMetreAlongTheSelectedFeature()
    OnUiThread(Sub()
      LoadModel()
      Questions.Clear()
      Dim oSelected = ClientServiceProvider.SelectSet.SelectedObjects
      Dim asSeen As New List(Of String)
      Dim asIDs() As String = Nothing
      RunCommand(Sub(f)
                   f.TabControl1.SelectedTab = f.TabTest
                   ' The first click runs with nothing selected and gives the first expected
                   ' question. The second click, with S-1 selected, gives the second question, so
                   ' S-1 is not accepted as a straight piping feature.
                   Answer("OK")
                   f.btnCreateSupports.PerformClick()
                   oSelected.Add(Model("S-1"))
                   Answer("OK")
                   f.btnCreateSupports.PerformClick()
                   oSelected.Clear()
                   oSelected.Add(Model("P-100-1-SF1"))
                   ' The system chooser is answered with HS-100 before the click that places the
                   ' supports on P-100-1-SF1.
                   WhenShown(ChooseSystem("HS-100"))
                   f.btnCreateSupports.PerformClick()
                   asSeen.Add(Status(f))
                   asIDs = gParameters.TestSupports.Split(","c)
                   f.btnTestClear.PerformClick()
                   ' Only "Test Supports cleared." is expected here, so TestSupports must be empty
                   ' after the clear.
                   asSeen.Add(Status(f) & gParameters.TestSupports)
                 End Sub)
      ' The transaction is aborted after the command. The Find calls below still succeed, so at
      ' this point none of the 20 IDs belongs to an object that is marked deleted.
      ClientServiceProvider.TransactionMgr.Abort()

      Assert.Equal({"No Piping feature selected!", "No Piping straight feature selected!"}, Questions)
      Assert.Equal({"20 Supports placed.", "Test Supports cleared."}, asSeen)
      Dim oSupports = asIDs.Select(Function(s) CType(ModelFile.Find(s), DesignSupport)).ToList()
      ' Support i is placed at x = i * 0.5, with y 0 and z 3, so the positions run from 0.5 up to
      ' 10.0 in steps of 0.5. The comparison uses the text from PosToString, not the raw doubles.
      Assert.Equal(Enumerable.Range(1, 20).Select(Function(i) ModWitz.PosToString(New Position(i * 0.5, 0, 3))), oSupports.Select(Function(s) ModWitz.PosToString(s.SupportPosition)))
      ' SystemChildren leaves out deleted children, so 23 counts only the children of HS-100 that
      ' are still live.
      Assert.Equal(23, CType(Model("HS-100"), ISystem).SystemChildren.Count)
    End Sub)
  End Sub

  <Fact>
  Public Sub TheLogShowsSortsHidesAndWritesEachEntryToItsFile()
    OnUiThread(Sub()
      LoadModel()
      Dim sLog As String = Path.Combine(NewDir(), "obdazo.log")
      Dim asSeen As New List(Of String)
      RunCommand(Sub(f)
                   ' The export runs before any message exists and reports "No messages.".
                   f.btnExportLog.PerformClick()
                   asSeen.Add(Status(f))
                   gFrmLog.LogPath = sLog
                   gFrmLog.Output("beta", FrmLog.ErrorStates.ES_Error)
                   gFrmLog.Output("alpha", FrmLog.ErrorStates.ES_Warning)
                   ' From here on only errors are kept, so the warning "gamma" appears neither in
                   ' the list nor in the file.
                   gFrmLog.ErrorLevel = "Error"
                   gFrmLog.Output("gamma", FrmLog.ErrorStates.ES_Warning)
                   gFrmLog.Output(New String("z"c, 300), FrmLog.ErrorStates.ES_Error)
                   WhenShown(Of FrmLog)(Sub(l)
                                          ' The first click on column 5 sorts by text ascending,
                                          ' giving "alpha,beta,Start Logging ...". The second
                                          ' click reverses the order, so the list then ends with
                                          ' ",beta,alpha".
                                          Raise(l.lstLog, "OnColumnClick", New ColumnClickEventArgs(5))
                                          asSeen.Add(String.Join(",", l.lstLog.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(5).Text)))
                                          Raise(l.lstLog, "OnColumnClick", New ColumnClickEventArgs(5))
                                          asSeen.Add(String.Join(",", l.lstLog.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(5).Text)))
                                          gFrmLog.Output("delta", FrmLog.ErrorStates.ES_Error)
                                          Raise(l.lstLog, "OnColumnClick", New ColumnClickEventArgs(0))
                                          asSeen.Add(String.Join(",", l.lstLog.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(5).Text.Length)))
                                          l.btnCancel.PerformClick()
                                        End Sub)
                   Raise(f.StatusStrip1, "OnMouseDoubleClick", Mouse(MouseButtons.Left))
                   WaitEnabled(f)
                   ' The left double click on the status strip follows the log form's Cancel, and
                   ' the log is expected to be hidden afterwards.
                   asSeen.Add(CStr(gFrmLog.Visible))
                 End Sub)

      Assert.Equal("No messages.", asSeen(0))
      Assert.StartsWith("alpha,beta,Start Logging ", asSeen(1))
      Assert.EndsWith(",beta,alpha", asSeen(2))
      Assert.StartsWith("41,", asSeen(3))
      Assert.Equal("False", asSeen(4))
      Dim asLines = File.ReadAllLines(sLog)
      Assert.Equal(5, asLines.Length)
      Assert.EndsWith(vbTab & "delta", asLines(4))
      Assert.EndsWith(vbTab & "beta", asLines(1))
      Assert.Contains("Warning", asLines(2))
    End Sub)
  End Sub
  <Fact>
  Public Sub TheLogKeepsEntriesUpToItsLevelAndOfItsDebugModes()
    OnUiThread(Sub()
      Using oLog As New FrmLog(FrmLog.Media.Form)
        ' "war" is read as Warning and "a-c" is stored as "abc", as the check below shows.
        oLog.ErrorLevel = "war"
        oLog.DebugMode = "a-c"
        oLog.Output("warning", FrmLog.ErrorStates.ES_Warning)
        oLog.Output("information", FrmLog.ErrorStates.ES_Informational)
        ' "debug bc" is kept and "debug ad" is dropped even though mode a is on, so having one of
        ' an entry's modes on is not enough. The informational entry is dropped because it is
        ' below Warning.
        oLog.Output("debug bc", FrmLog.ErrorStates.ES_Warning, "bc")
        oLog.Output("debug ad", FrmLog.ErrorStates.ES_Warning, "ad")
        Assert.Equal({"Warning", "abc"}, {oLog.ErrorLevel, oLog.DebugMode})
        ' Skip(1) passes over the row that is already there before these outputs.
        Assert.Equal({"warning", "debug bc"}, oLog.lstLog.Items.Cast(Of ListViewItem).Skip(1).Select(Function(i) i.SubItems(5).Text))
        ' An unknown name gives ES_Tracking, a number gives that value even when it is not a named
        ' state, and "debug" gives ES_Debug.
        Assert.Equal({FrmLog.ErrorStates.ES_Tracking, CType(256, FrmLog.ErrorStates), FrmLog.ErrorStates.ES_Debug},
                     {FrmLog.ErrorLevelNumber("x"), FrmLog.ErrorLevelNumber("256"), FrmLog.ErrorLevelNumber("debug")})
      End Using
    End Sub)
  End Sub

  <Fact>
  Public Sub TheLogWritesItsXmlFileAndWorksheetAndTakesInFilesAndStatistics()
    OnUiThread(Sub()
      Dim sDir As String = NewDir()
      Dim sXml As String = Path.Combine(sDir, "log.xml")
      Dim sInput As String = Path.Combine(sDir, "input.txt")
      File.WriteAllLines(sInput, {"first line", "second line"})
      Dim oSheet As New Sheet
      ' TEMP is pointed at the test folder, because the last check looks there for S3DObdazo.log.
      Environment.SetEnvironmentVariable("TEMP", sDir)
      Using oLog As New FrmLog(FrmLog.Media.Form Or FrmLog.Media.XMLFile)
        oLog.XMLLogPath("") = sXml
        oLog.ExcelSheet = oSheet
        oLog.Output("broken", FrmLog.ErrorStates.ES_Error)
        oLog.AddFile(sInput)
        oLog.ErrorStatistic()
        ' The XML path is cleared just before FinalSave, yet the XML file is still read below.
        oLog.XMLLogPath("") = ""
        oLog.FinalSave()
      End Using

      Dim oEntries = XDocument.Load(sXml).Root.Element("ENTRIES").Elements().ToList()
      ' After the General entry come the error, the two lines read from the input file, the two
      ' statistic lines and one more informational entry.
      Assert.Equal({"General", "Error", "Informational", "Informational", "Informational", "Informational", "Informational"}, oEntries.Select(Function(e) e.Name.LocalName))
      Assert.Equal({"broken", "first line", "second line", "Error Messages:", "1 Errors."}, oEntries.Skip(1).Take(5).Select(Function(e) e.Value.Trim()))
      ' Sheet cells are keyed "row,column". The first output lands on row 5, with its level in
      ' column 2 and its text in column 6, and the first file line follows on row 6.
      Assert.Equal({"Error", "broken"}, {oSheet.Values("5,2").Text, oSheet.Values("5,6").Text})
      Assert.NotNull(oSheet.Values("5,2").Interior.Color)
      Assert.Equal("first line", oSheet.Values("6,6").Text)
      Assert.Contains("Error Messages:", File.ReadAllText(Path.Combine(sDir, "S3DObdazo.log")))
    End Sub)
  End Sub

  <Fact>
  Public Sub HelpOpensThePageOfItsTabAndItsPdfButtonReportsAMissingManual()
    OnUiThread(Sub()
      LoadModel()
      Questions.Clear()
      Dim asSeen As New List(Of String)
      RunCommand(Sub(f)
                   WhenShown(Of frmHelp)(Sub(h)
                                           asSeen.Add(h.HelpTyp)
                                           Answer("OK")
                                           h.btnPDF.PerformClick()
                                           h.btnCancel.PerformClick()
                                         End Sub)
                   f.btnHelpExport.PerformClick()
                 End Sub, "HelpFile=missing.pdf")
      ' The Export help button opens the help form with HelpTyp "Export".
      Assert.Equal({"Export"}, asSeen)
      Assert.Equal({"Help file not found: " & ModWitz.FullPath("missing.pdf")}, Questions)
    End Sub)
  End Sub
End Class
