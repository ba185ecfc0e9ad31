''' <summary>
''' Shows a help window whose page is one of three HTML texts, chosen by the public HelpTyp field,
''' which the caller must set before the form loads. The constructor builds the three texts as VB
''' XML literals, and the Load handler serializes the chosen one and writes it into the embedded
''' browser. Further buttons close the form, open an external PDF help file from the configured
''' parameters, and, only while a debugger is attached, copy a chosen file to the clipboard as
''' Base64 text.
''' </summary>
Public Class frmHelp
    ''' <summary>
    ''' Chooses the page in frmHelp_Load: "Import", "Export" and "Test" select their texts, and any
    ''' other value, the initial one included, shows the Import page.
    ''' </summary>
    Public HelpTyp As String = ""

    ''' <summary>
    ''' These have no As clause, so they are Object fields holding the XElement values built in New;
    ''' their ToString calls in the Load handler are late-bound and return the markup text.
    ''' </summary>
    Dim HelpTextImport, HelpTextExport, HelpTextTest

    Public Sub New()
      ' VB XML literals must be well-formed XML, which is why empty tags are written as pairs such
      ' as <hr></hr>; a stray unclosed tag would stop compilation.
      HelpTextImport = _
      <HTML>
        <TITLE>Import Obdazo STK Files</TITLE>
        <BODY>
          <h1>Import Obdazo STK  Files</h1>
          <p align="justify">The Tab "Import allows to import "stk"-files into
S3D, creating support components of Obdazo parts.</p>
          <hr></hr>
          <h2>Import</h2>
          <p align="justify">The import tab will show a list of files.
The list can be filled with a list of "stk"-files. </p>
          <p align="justify">The following colors will be used for the files</p>
          <ul type="circle">
            <li>Red - the file is not in .stk format or no S3Dsupport is specified. </li>
            <li>blue - a designed support could be found in the file. </li>
            <li>green - the parts are added to the designed support. </li>
            <li>Dark Red - Error when placing the parts. </li>
          </ul>
          <p alting="justify">Using the Buttons "Add File" or "Add Directory" additional
 stk-files can be added to the list, additional files can also be added by using drag/drop.</p>
          <p align="justify">When selecting a file in the list and clicking with the right mouse button,
a context menu appears, which allows to view the file, zoom to the support
and add parts to the support.</p>
          <p align="justify">The button "Import" will  add the parts to all 
Designed supports, where the stk-file is marked blue and the checkbox checked.</p>
          <hr></hr>
          <h2>The Logfile</h2>
          <p align="justify">The logfile can be viewed by a double click with the left mouse button to the status bar.</p>
          <hr></hr>
          <h2>The Configuration File</h2>
          <p align="justify">The configuration file can be viewed and edited by a double click with the right mouse button to the status bar.</p>
          <hr></hr>
          <p align="justify">A. Author, 2015/05/09, author@example.com</p>
        </BODY>
      </HTML>
      ' Built the same way as the Import page, and shown when HelpTyp is "Export".
      HelpTextExport = _
      <HTML>
        <TITLE>Export Obdazo FIN Files</TITLE>
        <BODY>
          <h1>Export Obdazo FIN-Files</h1>
          <p align="justify">The Tab "Export" allows to export fin files from
S3D designed supports.</p>
          <hr></hr>
          <h2>Export</h2>
          <p align="justify">Using the right mouse menu, a single support can be processed: </p>
          <ul type="circle">
            <li>S3D can zoom to the support </li>
            <li>A fin file can be created for this support </li>
            <li>The support can be removed from the menu </li>
          </ul>
          <p align="justify">With the button "Export" for all checked supports a .fin file will be written. </p>
          <p alting="justify">Using the Buttons "Add Support" or "Add Supports in System" additional
supports can be added to the list. "Add Supports in System" will show a form to select the system,
"Add Support" will hide the Obdazo form and allow to select one support interactivly. When
selected, the form is shown again. To return to the form without selecting a new support
use the right mouse button.</p>
          <p align="justify">When selecting a support in the list and clicking with the right mouse button,
a context menu appears, which allows to zoom to the support or create an export file for this support.
</p>
          <p align="justify">The button "Export" will  create export fin-files for all 
 Designed supports, where the checkbox is checked.</p>
          <p align="justify">All export files will be placed into the directory
specified via the textbox "Directory to place export files". The name of the file is
always the object id of the support.</p>
          <hr></hr>
          <h2>The Logfile</h2>
          <p align="justify">The logfile can be viewed by a double click with the left mouse button to the status bar.</p>
          <hr></hr>
          <h2>The Configuration File</h2>
          <p align="justify">The configuration file can be viewed and edited by a double click with the right mouse button to the status bar.</p>
          <hr></hr>
          <p align="justify">A. Author, 2015/05/09, author@example.com</p>
        </BODY>
      </HTML>

      ' Shown when HelpTyp is "Test"; set in the constructor, so all three texts exist before Load
      ' picks one.
      HelpTextTest = _
      <HTML>
        <TITLE>Test Obdazo FIN Files</TITLE>
        <BODY>
          <h1>Test Obdazo FIN-Files</h1>
          <p align="justify">The Tab "Test" allows to create a number of designed supports along a selected straigt feature.</p>
          <hr></hr>
          <p align="justify">Before calling the Obdazo custom command, a straigt feature has to be selected.  </p>
          <p align="justify">When pressing the button "Create Supports", a number of designed supports will be created
along the straight feature. The Objectids of the supports will be kept in the configuration variable "TestSupports". </p>
          <p align="justify">When later on a .stk file is read without a reference to a support,
a support from this lists will be taken automatically. 
This allows to read in a number of .stk files without references to a support and add
the support automatically for testing purposes.  </p>
          <p align="justify">Pressing the button "Clear", will clear the list of supports, allowing normal operation.</p>
          <p align="justify">A. Author, 2016/04/13, author@example.com</p>
        </BODY>
      </HTML>

      InitializeComponent()
    End Sub

    Private Sub frmHelp_Load(sender As Object, e As EventArgs) Handles Me.Load
      Me.Text = My.Application.Info.ProductName & " Help"
      ' Loads a blank page so the browser has a document for the Write call below to fill.
      WebBrowser1.Navigate("about:blank")

      Dim sText As String
      Select Case HelpTyp
        Case "Import"
          sText = HelpTextImport.ToString
        Case "Export"
          sText = HelpTextExport.ToString
        Case "Test"
          sText = HelpTextTest.ToString
        ' Falls back to the Import page so an unexpected HelpTyp still shows some help rather than
        ' an empty window.
        Case Else
          sText = HelpTextImport.ToString
      End Select

      ' Writes the serialized XML straight into the blank document, so the browser renders it as
      ' HTML.
      WebBrowser1.Document.Write(sText)
      ' The Base64 tool is offered only when a debugger is attached, so users running normally
      ' never see it.
      btnToBase64.Visible = Debugger.IsAttached
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
      Me.Close()
    End Sub

    ''' <summary>
    ''' Reads the whole file into one byte array and returns it as Base64 text; any exception is
    ''' passed to the log form's handler and an empty string is returned.
    ''' </summary>
    Private Function ConvertToBase64(sPath As String) As String
      Try

        Using oFs = New System.IO.FileStream(sPath, IO.FileMode.Open, IO.FileAccess.Read)
          ' The upper bound is Length - 1, so the array holds exactly Length bytes; an empty file
          ' gives bound -1, an empty array and an empty Base64 result.
          Dim BinaryData(oFs.Length - 1) As Byte

          oFs.Read(BinaryData, 0, oFs.Length)
          Return Convert.ToBase64String(BinaryData)
        End Using
      Catch ex As Exception
        ModWitz.gFrmLog.ExceptionHandler(ex, "")
        Return ""
      End Try

    End Function


    ''' <summary>
    ''' Asks for a file, GIF by default, converts it with ConvertToBase64 and puts the text on the
    ''' clipboard; errors go to the log form's handler.
    ''' </summary>
    Private Sub BtnToBase64_Click(sender As Object, e As EventArgs) Handles btnToBase64.Click
      Try
        Dim oDialog As New OpenFileDialog()
        Dim sPath As String = ""

        With oDialog
          .Filter = "Gif Files (*.gif)|*.gif|All Files|*.*"
          .FilterIndex = 1
          .InitialDirectory = My.Application.Info.DirectoryPath
          .Title = "Select GIF File"

          ' Any result but OK, such as Cancel, leaves the handler at once and the clipboard is
          ' untouched.
          Select Case .ShowDialog()
            Case Windows.Forms.DialogResult.OK
              sPath = .FileName
            Case Else
              Exit Sub
          End Select
        End With

        Dim sBase64 As String = ConvertToBase64(sPath)
        ' Replaces whatever the clipboard held with the Base64 text.
        Clipboard.SetText(sBase64)
        MsgBox("Check clipboard for Base64 code!")

      Catch ex As Exception
        ModWitz.gFrmLog.ExceptionHandler(ex, "")
      End Try

    End Sub

    ''' <summary>
    ''' Opens the PDF help file named in gParameters.HelpFile, resolving a relative name first; a
    ''' missing file is reported in a message box.
    ''' </summary>
    Private Sub btnPDF_Click(sender As Object, e As EventArgs) Handles btnPDF.Click
      Try

        Dim sPDF As String = gParameters.HelpFile
        ' A name is taken as absolute when it starts with "\\" (UNC) or its second character is
        ' ":", so "C:\docs\help.pdf" is used as is while "docs\help.pdf" goes through FullPath; a
        ' name shorter than two characters makes Substring throw, which the Catch logs.
        If Not ((sPDF.StartsWith("\\"))) And Not sPDF.Substring(1, 1) = ":" Then
          sPDF = FullPath(sPDF)
        End If
        If System.IO.File.Exists(sPDF) Then
          ' Starting a document path opens it in the application associated with its extension.
          Process.Start(sPDF)
        Else
          MessageBox.Show("Help file not found: " & sPDF)
        End If
      Catch ex As Exception
        gFrmLog.ExceptionHandler(ex, "")
      End Try
    End Sub


  End Class
