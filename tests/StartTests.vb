Imports Ingr.SP3D.Common.Client

Public Class StartTests
  <Fact>
  Public Sub StartAndExitWritesConfigurationAndTheArgumentWinsOverTheFile()
    ' Loading the model, writing the configuration and running the command all happen inside this
    ' one callback.
    OnUiThread(Sub()
      LoadModel()
      Dim sConfig As String = S3DObdazo.ModWitz.FullPath("ObdazoConfig.xml")
      File.WriteAllText(sConfig, "<Configuration><Parameters>" &
        "<Parameter Name=""Editor"" Value=""fromfile""/><Parameter Name=""HelpFile"" Value=""manual.pdf""/>" &
        "</Parameters></Configuration>")

      ' The command gets Editor=fromargument as its argument, and the callback expects the form to
      ' show four tab pages.
      RunCommand(Sub(f) Assert.Equal(4, f.TabControl1.TabPages.Count), "Editor=fromargument")

      Dim oValues = XDocument.Load(sConfig).Descendants("Parameter").ToDictionary(Function(p) p.@Name, Function(p) p.@Value)
      Assert.Equal("fromargument", oValues("Editor"))
      Assert.Equal("manual.pdf", oValues("HelpFile"))
      ' CommitIntervall does not appear in the file written above, yet 20 is expected after the
      ' run, so values missing from the file are still written out on exit.
      Assert.Equal("20", oValues("CommitIntervall"))
      Assert.Null(CommandManager.ActiveCommand)
    End Sub)
  End Sub
End Class
