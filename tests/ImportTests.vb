Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Common.Client
Imports Ingr.SP3D.Common.Client.Services
Imports Ingr.SP3D.Support.Middle
Imports S3DObdazo

''' <summary>
''' Tests of the import side. .stk files are dropped on trvFINFiles or read by FinFile, and their
''' parts are placed into supports. Message boxes are answered ahead by Answer, and the results are
''' checked on components, ports and properties.
''' </summary>
Public Class ImportTests
  ''' <summary>A .stk file with these PART lines (number ; quantity ; type) and OBJECT lines.</summary>
  Private Shared Function Stk(ByVal sDir As String, ByVal sName As String, ByVal sSupport As String, ByVal asParts() As String, ByVal ParamArray asObjects() As String) As String
    Dim sFile As String = Path.Combine(sDir, sName)
    ' Each PART or OBJECT argument follows one space after its keyword, so "1 ; 1 ; ZGM 12-100"
    ' gives " PART 1 ; 1 ; ZGM 12-100". With sSupport Nothing the SUPPORTOBID line is left blank,
    ' the case of a file without a support. No COUNT lines are written.
    File.WriteAllLines(sFile, New String() {"BEGIN ASSEMBLY-DATA", If(sSupport Is Nothing, "", " SUPPORTOBID " & sSupport), "END ASSEMBLY-DATA",
      "BEGIN PARTS-LIST"}.Concat(asParts.Select(Function(p) " PART " & p)).Concat({"END PARTS-LIST", "BEGIN CAD-OBJECTS-LIST"}) _
      .Concat(asObjects.Select(Function(o) " OBJECT " & o)).Concat({"END CAD-OBJECTS-LIST"}))
    Return sFile
  End Function

  Private Shared Function Ports(ByVal oComponent As BusinessObject) As Dictionary(Of String, String)
    ' Each physical port is keyed by its IJHgrPort name, and its origin is formatted by
    ' PosToString, for example "8.000, 0.000, 3.000"; ToDictionary throws if two ports share a
    ' name.
    Return CType(oComponent, SupportComponent).GetConnectablePorts(PortType.PhysicalPort).Cast(Of Port)().ToDictionary(
      Function(p) CType(p.GetPropertyValue("IJHgrPort", "Name"), PropertyValueString).PropValue, Function(p) ModWitz.PosToString(p.Origin))
  End Function

  Private Shared Function Components(ByVal sSupport As String) As List(Of BusinessObject)
    ' These are the support's assembly children in the order the tests index into.
    Return CType(Model(sSupport), DesignSupport).AssemblyChildren.ToList()
  End Function

  <Fact>
  Public Sub ImportPlacesTheFilesPartsIntoItsSupport()
    OnUiThread(Sub()
      LoadModel()
      Dim sFile As String = Path.Combine(NewDir(), "example.stk")
      ' The copy sits in a fresh directory, so the test works on its own file.
      File.Copy(Path.Combine(Dir, "example.stk"), sFile)
      ' Questions collects across tests, so it is emptied to hold only this test's message boxes.
      Questions.Clear()
      RunCommand(Sub(f)
                   f.TabControl1.SelectedTab = f.Import
                   Drop(f.trvFINFiles, sFile)
                   Dim oNode As TreeNode = f.trvFINFiles.Nodes(0)
                   ' Before the import, the file's node names its support and is blue and checked.
                   Assert.Equal({"Support: S-3", Color.Blue.Name, "True"}, {oNode.Nodes(0).Text, oNode.ForeColor.Name, CStr(oNode.Checked)})
                   ' Answer is armed before the click, since the message box is modal and the
                   ' click returns only after it is answered.
                   Answer("Yes")
                   f.btnImport.PerformClick()
                   Assert.Equal("Done.", Status(f))
                   Assert.Equal(Color.Green, oNode.ForeColor)
                   ' After a finished import, the node turns green and holds three child nodes.
                   Assert.Equal(3, oNode.Nodes.Count)
                 End Sub)

      Assert.Equal({"2 parts created." & vbCrLf & "Do you want to Commit the Changes?"}, Questions)
      Dim oParts = Components("S-3")
      Assert.Equal({"WZN_HZN-12.114", "WZN_ZGM_12"}, oParts.Select(Function(c) c.ToString()))
      ' The clamp's Route port lands at 8, 0, 3 and its RodEnd 0.1 above it; the rod then runs
      ' from 3.4 to 3.7, 0.3 long.
      Assert.Equal("8.000, 0.000, 3.000", Ports(oParts(0))("Route"))
      Assert.Equal("8.000, 0.000, 3.100", Ports(oParts(0))("RodEnd"))
      Assert.Equal("8.000, 0.000, 3.400", Ports(oParts(1))("RodEnd"))
      Assert.Equal("8.000, 0.000, 3.700", Ports(oParts(1))("RodEnd2"))
      ' The clamp's range is expected to be 0.16 deep in Y.
      Assert.Equal(0.16, CType(oParts(0), SupportComponent).Range.High.Y - CType(oParts(0), SupportComponent).Range.Low.Y, 6)
      ' The support is expected to record the file name and the file's type and load type, and the
      ' rod to be marked as controlled by the third party.
      Assert.Equal("example.stk", getProperty(Model("S-3"), "IJHgr3rdParty", "ThirdPartySupName"))
      Assert.Equal("Haenger", getProperty(Model("S-3"), "IJUAHgrDesignSupp", "LK_Typ"))
      Assert.Equal("1/4", getProperty(Model("S-3"), "IJUAHgrDesignSupp", "LOAD_TYPE"))
      Assert.Equal("True", getProperty(oParts(1), "IJHgr3rdParty", "ControlledBy3rdParty"))
      Assert.Equal("0.000", getProperty(oParts(1), "IJOAHgrOccLength", "Length"))
    End Sub)
  End Sub

  <Fact>
  Public Sub AValveClampEndsWithItsRoutePortOnThePointOfTheFile()
    OnUiThread(Sub()
      ' This alters a copy of model.xml: a VKK clamp enters the catalog with its Route port 0.05
      ' below its origin and Hole1 0.1 above.
      Dim oModel = XDocument.Load(Path.Combine(Dir, "model.xml"))
      oModel.Root.Element("catalog").Add(XElement.Parse("<part name=""WZN_VKK_25_0001"" bom=""VKK 25 clamp"" low=""-0.05 -0.05 -0.1"" high=""0.05 0.05 0.1"">" &
        "<port name=""Route"" offset=""0 0 -0.05""/><port name=""Hole1"" offset=""0 0 0.1""/></part>"))
      Dim sModel As String = Path.Combine(NewDir(), "model.xml")
      oModel.Save(sModel)
      ' The altered copy is loaded in place of LoadModel, which would read the unaltered file.
      ModelFile.Load(sModel)
      gParameters = New ModWitz.MyParameters()
      ' "VKK 25.1-9" has to become WZN_VKK_25_0001, just as VGR 25.1-9 gives WZN_VGR_25_0001 in
      ' the next test.
      Dim sFile As String = Stk(NewDir(), "vkk.stk", Model("S-3").ObjectID, {"1 ; 1 ; VKK 25.1-9"}, "1 ; 0 ; 1 ; 0 ; 0 ; 0 ; 3000 ; 0")
      Dim iErr As Integer = 0, iOK As Integer = 0
      ' CreateParts returns how many parts it made, here the one clamp; its Route port is expected
      ' on the same point as in the first test, even though the port is offset from the part's
      ' origin.
      Assert.Equal(1, New FinFile(New TreeNode, sFile).CreateParts(iErr, iOK, False))
      Assert.Equal("8.000, 0.000, 3.000", Ports(Components("S-3")(0))("Route"))
    End Sub)
  End Sub

  <Fact>
  Public Sub CatalogNamesAreBuiltByTheMakersFamilyRules()
    OnUiThread(Sub()
      LoadModel()
      gParameters = New ModWitz.MyParameters()
      Dim asTypes() As String = {"LKF 12-034.05", "MSN 1.2.3-7", "ZZF 12.005.0", "KHD 05.1", "FSG 05.1", "HZV 12-37.1", "HZN 12-37.1",
                                 "VGR 25.1-9", "LKL 12.3456.7-8", "FSN 100.200.300.400", "ZLV 12.3.4", "ABC 1", "DIN 933"}
      ' Select with an index numbers the parts 1 to 13 in list order.
      Dim sFile As String = Stk(NewDir(), "names.stk", Model("S-3").ObjectID, asTypes.Select(Function(t, i) (i + 1) & " ; 1 ; " & t).ToArray())
      Dim oNode As New TreeNode
      Dim oFin As New FinFile(oNode, sFile)
      Dim iErr As Integer = 0, iOK As Integer = 0
      ' None of the thirteen names is in the catalog, so nothing is made and each part counts as
      ' an error.
      Assert.Equal(0, oFin.CreateParts(iErr, iOK, False))

      Assert.Equal(13, iErr)
      ' The second column shows the rule per family. MSN pads its last number to three digits (7
      ' gives 007), and VGR turns 1-9 into 0001. HZN keeps 12-37 while HZV keeps only 12, and FSN
      ' keeps the first three groups without a prefix. An unknown family is reported as not
      ' implemented, and DIN 933 as not existing in S3D.
      Assert.Equal({"Support: S-3",
        "Part(1) LKF 12-034.05  WZN_LKF12_5_34 not found in catalog.",
        "Part(2) MSN 1.2.3-7  WZN_MSN_1_2_3_007 not found in catalog.",
        "Part(3) ZZF 12.005.0  WZN_ZZF_12_0_5 not found in catalog.",
        "Part(4) KHD 05.1  WZN_KHD_5 not found in catalog.",
        "Part(5) FSG 05.1  WZN_FSG_A_5 not found in catalog.",
        "Part(6) HZV 12-37.1  WZN_HZV-12 not found in catalog.",
        "Part(7) HZN 12-37.1  WZN_HZN-12-37 not found in catalog.",
        "Part(8) VGR 25.1-9  WZN_VGR_25_0001 not found in catalog.",
        "Part(9) LKL 12.3456.7-8  WZN_LKL12_7_456 not found in catalog.",
        "Part(10) FSN 100.200.300.400  FSN 100.200.300 not found in catalog.",
        "Part(11) ZLV 12.3.4  WZN_ZLV_12_3 not found in catalog.",
        "Part(12) ABC 1  part not implemented.",
        "Part(13) DIN 933  part does not exist in S3D."}, oNode.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
      ' A file with parts in error ends in ComponentsPlaceInError.
      Assert.Equal(FinFile.FINStatus.ComponentsPlaceInError, oFin.Status)
    End Sub)
  End Sub

  <Fact>
  Public Sub APortThePartLacksIsAnErrorOfTheFile()
    OnUiThread(Sub()
      LoadModel()
      ' The nut is made, yet it is counted as a component with errors, which turns the node dark
      ' red.
      Dim sFile As String = Stk(NewDir(), "nut.stk", Model("S-3").ObjectID, {"1 ; 1 ; ZMM 12-5"}, "1 ; 0 ; 1 ; 0 ; 0 ; 0 ; 3000 ; 0")
      Questions.Clear()
      RunCommand(Sub(f)
                   f.TabControl1.SelectedTab = f.Import
                   Drop(f.trvFINFiles, sFile)
                   Answer("Yes")
                   f.btnImport.PerformClick()
                   Assert.Equal(Color.DarkRed, f.trvFINFiles.Nodes(0).ForeColor)
                 End Sub)
      ' The commit question states both the count of parts made and the count of components in
      ' error.
      Assert.Equal({"1 parts created." & vbCrLf & "There were 1 components with errors!" & vbCrLf & "Do you want to Commit the Changes?"}, Questions)
    End Sub)
  End Sub

  <Fact>
  Public Sub FilesWithoutSupportTakeTheTestSupportsThenAPick()
    OnUiThread(Sub()
      LoadModel()
      Dim sDir As String = NewDir()
      For Each sName In {"a.stk", "b.stk", "c.stk"}
        Stk(sDir, sName, Nothing, {"1 ; 1 ; ZGM 12-100"}, "1 ; 0 ; 1 ; 0 ; 0 ; 0 ; 3400 ; 300")
      Next
      Dim asSeen As New List(Of String)
      OnForm(Sub(f)
               For Each oNode As TreeNode In f.trvFINFiles.Nodes
                 asSeen.Add(oNode.Nodes(0).Text & " " & oNode.ForeColor.Name & " " & oNode.Checked)
               Next
               ' Chooses selectsupport on the one file still black, that is, the file left without
               ' a support.
               Menu(f, "menuChoiceImport", f.trvFINFiles.Nodes.Cast(Of TreeNode).First(Function(n) n.ForeColor = Color.Black), "selectsupport")
             End Sub)
      ' Arguments come as name=value pairs split by commas, and the TestSupports list is quoted
      ' because it contains a comma. The two test supports go to two of the three files.
      CommandManager.StartCommand(New Run, 0, "StartImportDirectory=" & sDir & ", *ActualTab=1, TestSupports=""" &
                                  Model("S-1").ObjectID & "," & Model("S-2").ObjectID & """")
      OnForm(Sub(f)
               f.btnFileCheckAll.PerformClick()
               asSeen.AddRange(f.trvFINFiles.Nodes.Cast(Of TreeNode).Select(Function(n) n.ForeColor.Name & " " & n.Checked))
             End Sub)
      ' Picking S-3 gives the black file its support, so the second pass finds all three files
      ' blue.
      CommandManager.Pick(Model("S-3"))
      Rethrow()
      ' The results are sorted because the test does not fix which file gets which support, or the
      ' order of the nodes.
      asSeen.Sort()
      Assert.Equal({"Blue True", "Blue True", "Blue True", "Error: No Support information found. Black False",
                    "Support: S-1 Blue True", "Support: S-2 Blue True"}, asSeen)
    End Sub)
  End Sub

  <Fact>
  Public Sub RemoveOldDeletesOnlyThisProgramsComponents()
    OnUiThread(Sub()
      LoadModel()
      Dim sDir As String = NewDir()
      Dim sS2 As String = Stk(sDir, "s2.stk", Model("S-2").ObjectID, {"1 ; 1 ; ZGM 12-100"}, "1 ; 0 ; 1 ; 0 ; 0 ; 0 ; 3400 ; 300")
      Dim sS3 As String = Stk(sDir, "s3.stk", Model("S-3").ObjectID, {"1 ; 1 ; ZGM 12-100"}, "1 ; 0 ; 1 ; 0 ; 0 ; 0 ; 3400 ; 300")
      RunCommand(Sub(f)
                   f.TabControl1.SelectedTab = f.Import
                   ' With ChkRemoveOld set, each import is expected to first delete the components
                   ' of the support that this program placed.
                   f.ChkRemoveOld.Checked = True
                   Drop(f.trvFINFiles, sS2, sS3)
                   Answer("Yes")
                   f.btnImport.PerformClick()
                   Answer("Yes")
                   ' This imports the parts of S-3's file again, then those of S-2's file,
                   ' answering the commit question each time.
                   Menu(f, "menuChoiceImport", f.trvFINFiles.Nodes(1), "parts")
                   Answer("Yes")
                   Menu(f, "menuChoiceImport", f.trvFINFiles.Nodes(0), "parts")
                 End Sub)
      ' After two imports each, S-3 holds one rod, so the earlier rod was removed; S-2 keeps the
      ' components it had besides its one rod, six in all.
      Assert.Equal(6, Components("S-2").Count)
      Assert.Equal(1, Components("S-3").Count)
    End Sub)
  End Sub

  <Fact>
  Public Sub NoAtTheCommitIntervalAbortsWhatWasMadeAndStops()
    OnUiThread(Sub()
      LoadModel()
      Dim sDir As String = NewDir()
      Dim sFirst As String = Stk(sDir, "first.stk", Model("S-3").ObjectID, {"1 ; 2 ; ZGM 12-100"}, "1 ; 0 ; 1 ; 0 ; 0 ; 0 ; 3400 ; 300")
      Dim sSecond As String = Stk(sDir, "second.stk", Model("S-1").ObjectID, {"1 ; 1 ; ZGM 12-100"}, "1 ; 0 ; 1 ; 0 ; 0 ; 0 ; 3400 ; 300")
      Dim sNothing As String = Stk(sDir, "nothing.stk", Model("S-1").ObjectID, {"1 ; 1 ; ABC 1"})
      Dim iCount As Integer = ModelFile.Objects.Count
      Dim asStatus As New List(Of String)
      Questions.Clear()
      RunCommand(Sub(f)
                   f.TabControl1.SelectedTab = f.Import
                   ' With CommitIntervall 1, the question comes after the first file's two rods,
                   ' and No aborts the whole import.
                   f.CommitIntervall = 1
                   Drop(f.trvFINFiles, sFirst, sSecond)
                   Answer("No")
                   f.btnImport.PerformClick()
                   asStatus.Add(Status(f))
                   f.btnRemoveFile.PerformClick()
                   ' A file whose only part is not implemented makes nothing and asks nothing.
                   Drop(f.trvFINFiles, sNothing)
                   f.btnImport.PerformClick()
                   asStatus.Add(Status(f))
                   f.btnRemoveFile.PerformClick()
                   ' With interval 0, no question is expected during this run.
                   f.CommitIntervall = 0
                   Drop(f.trvFINFiles, sFirst, sSecond)
                   ' The user presses Cancel while the second file is read.
                   AddHandler f.StatusStrip1.Items(0).TextChanged, Sub() If Status(f) = sSecond Then f.btnExitImport.PerformClick()
                   ' The status shows the path of the file being read, so the handler cancels on
                   ' the second file.
                   f.btnImport.PerformClick()
                   asStatus.Add(Status(f))
                 End Sub)
      ' This is the one question of the whole test; the later imports ask none.
      Assert.Equal({"2 parts created so far." & vbCrLf & "Do you want to Commit the Changes?"}, Questions)
      ' The cancelled run ends in "Aborted.." with two dots, unlike the refused commit.
      Assert.Equal({"Aborted.", "0 Parts created.", "Aborted.."}, asStatus)
      ' Nothing was kept: the object count is as before, and S-3 has no components.
      Assert.Equal(iCount, ModelFile.Objects.Count)
      Assert.Empty(Components("S-3"))
    End Sub)
  End Sub
End Class
