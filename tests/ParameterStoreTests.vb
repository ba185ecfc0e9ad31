Imports Ingr.SP3D.Common.Client.Services
Imports S3DObdazo

''' <summary>A parameter owner as a caller registers it through AddObject.</summary>
Public Class Owner
  Public Enum Access
    None = 0
    Read = 1
    Write = 2
    Run = 4
  End Enum
  <frmParameter.scParAttribute("Rights", Codelist:="*checkbox")> Public Rights As Access = Access.Read
  <frmParameter.scParAttribute("Colour of the marks")> Public Marks As Color = Color.Red
  <frmParameter.scParAttribute("Size")> Public Property Size As Integer = 3
End Class

Public Class ParameterStoreTests
  <Fact>
  Public Sub ValuesTakeQuotedTextAndFlagsTakeTheirSigns()
    Dim p As New ModWitz.MyParameters()
    ' Inside a quoted value a doubled quote stands for one quote character and a comma does not
    ' end the entry, so Editor is expected to become vi "x", y while HelpFile is read as plain
    ' text up to the next comma.
    p.Values = "Editor=""vi """"x"""", y"", HelpFile=a.pdf, UseProjection=False, OriginalPosition=True"
    Assert.Equal({"vi ""x"", y", "a.pdf"}, {p.Editor, p.HelpFile})
    ' Each flag is listed with a leading plus or minus sign, and a flag never set, such as
    ' SupportGetStkFileName, is still expected to appear with a minus sign; sorting on the name
    ' after the sign makes the check independent of output order.
    Assert.Equal({"+OriginalPosition", "-SupportGetStkFileName", "-UseProjection"}, p.Flags.Split(","c).OrderBy(Function(s) s.Substring(1)))
    ' Assigning the produced Flags text back must leave every flag unchanged.
    p.Flags = p.Flags
    Assert.Equal({False, True, False}, {p.UseProjection, p.OriginalPosition, p.SupportGetStkFileName})
    ' A flag name given without a sign, here OriginalPosition, is expected to read as False
    ' afterwards.
    p.Flags = "-UseProjection,OriginalPosition,+SupportGetStkFileName"
    Assert.Equal({False, False, True}, {p.Flag("UseProjection"), p.OriginalPosition, p.SupportGetStkFileName})
  End Sub

  <Fact>
  Public Sub TheXmlFileKeepsOtherEntriesAndAStoredDefaultFollowsTheNewDefault()
    Dim sFile As String = Path.Combine(NewDir(), "config.xml")
    File.WriteAllText(sFile, "<Configuration><Parameters>" &
      "<Parameter Name=""Other.Module"" Value=""keep""/>" &
      "<Parameter Name=""HelpFile"" Value=""b.pdf"" IsDefault=""0"" Kind=""manual""/>" &
      "<Parameter Name=""Epsilon"" Value=""0.001"" IsDefault=""1"" Unit=""m""/>" &
      "</Parameters><Other/></Configuration>")
    Dim p As New ModWitz.MyParameters()
    Dim sMsg As String = ""
    Assert.Equal(0, p.ReadXMLFile(sMsg, sFile))
    ' Epsilon is marked IsDefault=1, so its stored 0.001 is expected to give way to the current
    ' default 0.005, while HelpFile, marked IsDefault=0, keeps its stored value.
    Assert.Equal({"b.pdf", "0.005"}, {p.HelpFile, CStr(p.EPSILON)})
    p.Editor = "vi"
    ' The rewritten entry for Editor is expected to carry IsDefault=0, the default value and the
    ' description beside its value.
    Assert.Equal(0, p.WriteXMLFile(sMsg, sFile, True))

    Dim oDoc = XDocument.Load(sFile)
    Dim oPars = oDoc.Descendants("Parameter").ToDictionary(Function(x) x.@Name)
    ' Writing back into an existing file must keep unknown elements and parameters that this class
    ' does not own.
    Assert.NotNull(oDoc.Root.Element("Other"))
    Assert.Equal("keep", oPars("Other.Module").@Value)
    Assert.Equal({"vi", "0", "notepad", "Editor to show the .fin/.stk files"}, {oPars("Editor").@Value, oPars("Editor").@IsDefault, oPars("Editor").@Default, oPars("Editor").@Description})
    Assert.Equal({"0.005", "1"}, {oPars("Epsilon").@Value, oPars("Epsilon").@IsDefault})

    Dim sOther As String = Path.Combine(NewDir(), "other.xml")
    File.WriteAllText(sOther, "<Configuration><Parameters><Parameter Name=""HelpFile"" Value=""c.pdf""/></Parameters></Configuration>")
    ' Extra attributes read earlier, Kind on HelpFile and Unit on Epsilon, are expected to travel
    ' into a different file, and the in-memory b.pdf replaces that file's c.pdf.
    Assert.Equal(0, p.WriteXMLFile(sMsg, sOther))
    oPars = XDocument.Load(sOther).Descendants("Parameter").ToDictionary(Function(x) x.@Name)
    Assert.Equal({"b.pdf", "manual", "m"}, {oPars("HelpFile").@Value, oPars("HelpFile").@Kind, oPars("Epsilon").@Unit})
  End Sub

  <Fact>
  Public Sub TheSessionKeepsValuesInChunksAndTheEnvironmentCarriesThem()
    Dim p As New ModWitz.MyParameters()
    Dim sMsg As String = ""
    Dim sLong As String = New String("x"c, 45000)
    p.TestSupports = sLong
    Assert.Equal(0, p.WriteToSession(sMsg, "ChunkTest"))
    ' A 45000-character value is split across several session entries, and the first entry, with
    ' the suffix _1, is expected to hold exactly 40000 characters.
    Assert.Equal(40000, ClientServiceProvider.Preferences.GetStringValue("ChunkTest_1", "").Length)
    p.HelpFile = "h.pdf"
    p.WriteSession(sMsg)
    Dim q As New ModWitz.MyParameters()
    ' Reading under the same name must join the chunks back into the full 45000 characters.
    Assert.Equal(0, q.ReadFromSession(sMsg, "ChunkTest"))
    Assert.Equal(sLong, q.TestSupports)
    Dim r As New ModWitz.MyParameters()
    r.ReadSession(sMsg)
    Assert.Equal("h.pdf", r.HelpFile)

    p.Editor = "nano"
    ' The name is given in lower case but the variable written is Editor, so names are matched
    ' without regard to case.
    p.WriteEnvironment(sMsg, "editor")
    Assert.Equal("nano", Environment.GetEnvironmentVariable("Editor"))
    Environment.SetEnvironmentVariable("Editor", "ed")
    r.ReadEnvironment(sMsg, "editor")
    Assert.Equal("ed", r.Editor)
    Environment.SetEnvironmentVariable("Editor", "vim")
    ' With an empty name and the User target, the process-level value vim is expected not to reach
    ' r, so Editor stays ed.
    r.ReadEnvironment(sMsg, "", EnvironmentVariableTarget.User)
    Assert.Equal("ed", r.Editor)
  End Sub

  <Fact>
  Public Sub ObjectsBringTheirParametersAndTakeBackAValueLeftBehind()
    Dim p As New frmParameter.ScParameter()
    Dim o As New Owner
    ' AddObject turns each attributed field or property of the owner into a parameter, with the
    ' member's current value as the parameter value.
    p.AddObject(o)
    Assert.Equal({"Read", "Red", "3"}, {p.Value("Rights"), p.Value("Marks"), p.Value("Size")})
    ' A colour given as two numbers is expected to take 0 for the missing third one, so 255,128
    ' gives red 255, green 128, blue 0.
    p.Values = "Rights=Read+Run, Marks=""255,128"", Size=5"
    Assert.Equal({Owner.Access.Read Or Owner.Access.Run, Color.FromArgb(255, 128, 0)}, {CObj(o.Rights), CObj(o.Marks)})
    ' Combined enum flags are expected to be shown joined by plus signs, and the colour as
    ' hexadecimal ARGB text.
    Assert.Equal({"Read+Run", "#ffff8000", "5"}, {p.Value("Rights"), p.Value("Marks"), p.Value("Size")})
    ' After the owner is detached from Size, the value 5 stays in the store and is expected to be
    ' given to the next owner added.
    Assert.True(p.RemoveObject("Size", o))
    Dim o2 As New Owner
    p.AddObject(o2)
    Assert.Equal(5, o2.Size)
    Assert.True(p.Remove("Marks"))
    Dim oPar As frmParameter.lParameter = Nothing
    Assert.False(p.TryGetValue("Marks", oPar))
    p.AddTransient("A note", "Note", Nothing, "", "x")
    Assert.Equal("x", p.Value("Note"))
    ' After AddComment, Rights is expected not to be found by name, while the new name Access is.
    p.AddComment("Rights", "Who may use it", "Access")
    Assert.Equal({False, True}, {p.TryGetValue("Rights", oPar), p.TryGetValue("Access", oPar)})
  End Sub
End Class
