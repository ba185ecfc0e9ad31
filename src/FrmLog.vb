' Collects log messages from the rest of the program and sends each one to the targets chosen by
' the Media flags in mLogWhere: a list view on this form, a status bar label, a message box, a
' plain text file, an XML file and a late-bound worksheet object. Output filters a message by
' severity and debug letters, counts it, handles the status bar and the message box itself, then
' packs it into an Entry and hands it to OutputIntern, which writes to the list, the sheet and
' both files. The first list row of each message carries its Entry in Tag, so SaveToFile,
' CopyFirstLines and the time sort read entries back from the list view. Setting LogPath or
' ExcelSheet switches the matching flag and replays the listed entries into the new target, while
' XMLLogPath writes the XML header and writes the closing tags of the previous file. Shared
' helpers parse level names, expand debug-letter ranges, format dates and escape XML text.
Imports System.ComponentModel

''' <summary>
''' A form that stays alive for the whole run: closing it hides it unless mbCanClose is set, so
''' logged entries survive between views.
''' </summary>
Public Class FrmLog

    ' Communication Forms for tipping off user on process.

    ''' <summary>
    ''' Values for ErrorLevel
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum ErrorStates
        ''' <summary>
        ''' Not a flags enum. Apart from the first two, the values double from 4 to 1024, and a
        ''' larger value means a less important message. Output drops a message whose value is above
        ''' MaximumErrorShown, the sheet keeps the smallest value seen in a row, and each value is
        ''' also used directly as an index into mErrorMessages.
        ''' </summary>
        <Description("MessageBox")> ESI_MessageBox = 1 ' MessageBox mit anzeigen
        ''' <summary>
        ''' Only this member has bit 2 set, so Output's status bar test selects it by that bit. A
        ''' message of this state is shown on the status bar and then Output returns without listing
        ''' or writing it.
        ''' </summary>
        <Description("Statusbar")> ES_Statusbar = 2 '= 0 Anzeige in Statusbar
        <Description("General")> ES_General = 2 * 2 ' Informationstext
        <Description("Tracking")> ES_Tracking = 2 * 2 * 2 ' Programm wird abgebrochen
        <Description("Fatal")> ES_Fatal = 2 * 2 * 2 * 2 '  Todernst
        <Description("Error")> ES_Error = 2 * 2 * 2 * 2 * 2 ' Fehlernachricht, aber kein Programmabbruch
        <Description("Warning")> ES_Warning = 2 * 2 * 2 * 2 * 2 * 2 ' Programmarbeit wird fortgesetzt
        <Description("Informational")> ES_Informational = 2 * 2 * 2 * 2 * 2 * 2 * 2 ' Statistik
        <Description("Logfile")> ES_Logfile = 2 * 2 * 2 * 2 * 2 * 2 * 2 * 2 'Entwicklervariante. alles was ins LOG kann
        <Description("Debug")> ES_Debug = 2 * 2 * 2 * 2 * 2 * 2 * 2 * 2 * 2 ' Programmausgabe für den Debugger
        ''' <summary>
        ''' Marks the end of the list and sizes the counter array. ErrorLevelNames leaves out this
        ''' member and ESI_MessageBox because their names do not start with "ES_".
        ''' </summary>
        <Description("MAXIMUM")> ESI_MAXIMUM = 2 * 2 * 2 * 2 * 2 * 2 * 2 * 2 * 2 * 2 ' Ende der Aufzählung
    End Enum

    ''' <summary>
    ''' Output targets for log entries
    ''' </summary>
    ''' <remarks></remarks>
    <Flags()>
    Public Enum Media
        ''' <summary>
        ''' Each bit selects one output target in mLogWhere, and targets combine with Or; for
        ''' example Form Or File = 3 sends entries to the list view and to the text file.
        ''' </summary>
        Form = 1
        File = 2
        Sheet = 4
        Sp3dErrorlog = 8
        StatusBar = 2 * 2 * 2 * 2 '2^4 = 16
        XMLFile = 2 * 2 * 2 * 2 * 2 '2^5
        MessageBox = 2 * 2 * 2 * 2 * 2 * 2 '2^6 = 64
    End Enum

    ''' <summary>
    ''' Bits in mLogFields that choose which columns appear in the list view, the text file, the XML
    ''' file and the sheet. The message text itself is written regardless of these bits.
    ''' </summary>
    <Flags()> Public Enum Fields
        DateTime = 1
        Severity = 2
        Debug = 4
        Reference1 = 8
        Reference2 = 16
    End Enum

    ''' <summary>
    ''' One message as captured by Output. The first list view row of a message holds it in Tag; the
    ''' extra rows made for long or multi-line text hold Nothing there.
    ''' </summary>
    Private Class Entry
        Public eState As ErrorStates
        Public oTime As DateTime
        Public sSeverity As String
        Public sDebug As String
        Public sRef1 As String
        Public sRef2 As String
        Public sText As String
    End Class

    ''' <summary>
    ''' Pending header text. Output writes it once, before the first message that passes its filters
    ''' and is not status-bar-only, and then clears it.
    ''' </summary>
    Private mstrFirstMessage As String

    ''' <summary>
    ''' The largest ErrorStates value that Output still accepts; set through ErrorLevel as text.
    ''' </summary>
    Private MaximumErrorShown As ErrorStates
    ''' <summary>
    ''' Letters of enabled debug modes after range expansion. A message with a non-empty debug mode
    ''' passes only if that mode string occurs in here.
    ''' </summary>
    Private mDebugMode As String
    ''' <summary>
    ''' Zero or less means the status bar label receives the full text.
    ''' </summary>
    Public mMaxStatusBarLength As Integer = 0 'Multiline statusbar
    ''' <summary>
    ''' One counter per ErrorStates value, indexed by the enum value itself, so most slots between
    ''' the powers of two stay unused.
    ''' </summary>
    Private mErrorMessages() As Integer

    Private mLogPath As String
    Private mXmlLogPath As String
    ''' <summary>
    ''' Late-bound sheet object; Cells, Rows and Range are resolved at run time, so a wrong object
    ''' fails only when OutputIntern or ClearSheet uses it.
    ''' </summary>
    Private mExcelSheet As Object

    Private mStatusBar As ToolStripStatusLabel
    ''' <summary>
    ''' The set of targets OutputIntern writes to. LogPath, XMLLogPath, SetExcelSheet, LogForm,
    ''' LogSp3d and Statusbar each switch one bit.
    ''' </summary>
    Public mLogWhere As Media
    Private mLogFields As Fields
    ''' <summary>
    ''' Current reference values copied into each new Entry; changing them through Reference can
    ''' move the sheet to a new row.
    ''' </summary>
    Private msReference1 As String
    Private msReference2 As String

    Private msReference1Text As String
    Private msReference2Text As String

    'positions
    Private mlStartRow As Integer
    ''' <summary>
    ''' One-based sheet column numbers. A value of zero or less turns that column off in
    ''' OutputIntern. The default layout 1 to 6 follows the order of the list view columns.
    ''' </summary>
    Public mExcelColDateTime As Integer
    Public mExcelColSeverity As Integer
    Public mExcelColDebug As Integer
    Public mExcelColReference1 As Integer
    Public mExcelColReference2 As Integer
    Public mExcelColText As Integer
    ''' <summary>
    ''' Sheet row that receives the next entry; starts at mlStartRow and grows as rows are finished.
    ''' </summary>
    Public mlCurRow As Integer

    ''' <summary>
    ''' When True, entries with the same references share one sheet row and each further text goes
    ''' into the next free column; when False each entry gets a row of its own.
    ''' </summary>
    Public bMultiColumns As Boolean = True
    ''' <summary>
    ''' True while the current sheet row has no text yet, so the next entry starts it instead of
    ''' appending a column.
    ''' </summary>
    Private bStartNewRow As Boolean

    ''' <summary>
    ''' Raised for each message that takes the status bar path, whether or not a label is attached.
    ''' </summary>
    Public Event DisplayStatusbar(ByVal sMsg As String)

    ''' <summary>
    ''' When False, closing the form hides it and the XML closing tags are not written.
    ''' </summary>
    Public mbCanClose As Boolean

    ''' <summary>
    ''' Cleared by OutputIntern when an entry reached neither the sheet nor a file; set again by a
    ''' successful SaveToFile or a new LogPath.
    ''' </summary>
    Private mbLogSaved As Boolean

    ''' <summary>
    ''' Fields, column positions and reference titles must be set before CreateColumns runs, because
    ''' it reads mLogFields and the reference titles to build and size the list columns.
    ''' </summary>
    Public Sub New(Optional ByVal logWhere As Media = Media.Form)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        mbCanClose = False
        mbLogSaved = True

        ' Upper bound 1024 gives 1025 slots, so any ErrorStates value, ESI_MAXIMUM included, is a
        ' valid index.
        ReDim mErrorMessages(ErrorStates.ESI_MAXIMUM)

        ' With the default of ES_Logfile (256), only ES_Debug (512) and ESI_MAXIMUM are filtered
        ' out.
        MaximumErrorShown = ErrorStates.ES_Logfile
        ' Header is read here, so the header message shows the time the form was built, not the
        ' time of the first message.
        mstrFirstMessage = "Start Logging " & Header

        ' Logging starts at row 4, leaving rows 1 to 3 for the caller's own heading; rows from
        ' here down are cleared when a sheet is attached.
        mlStartRow = 4
        mExcelColDateTime = 1
        mExcelColSeverity = 2
        mExcelColDebug = 3
        mExcelColReference1 = 4
        mExcelColReference2 = 5
        mExcelColText = 6

        mlCurRow = mlStartRow

        msReference1Text = "Reference1"
        msReference2Text = "Reference2"

        bStartNewRow = True
        ' All optional fields are on by default, so the list shows every column until LogFields
        ' changes.
        mLogFields = Fields.DateTime Or Fields.Severity Or Fields.Debug Or Fields.Reference1 Or Fields.Reference2

        CreateColumns(lstLog)

        ' Without an argument, entries go only to the list view until a file, sheet or status bar
        ' is attached.
        mLogWhere = logWhere
    End Sub

    ''' <summary>
    ''' Returns sText as given on every path. Any exception inside is caught and printed to the
    ''' debug output, so a failing target never reaches the caller.
    ''' </summary>
    Public Function Output(ByVal sText As String, Optional ByVal eState As ErrorStates = ErrorStates.ES_Warning, Optional ByVal sDebugMode As String = "") As String
        Dim TextOut As Entry
        Dim sBld As Text.StringBuilder = New Text.StringBuilder

        ' Return Input or modified input with error description
        Output = sText

        Try
            ' Filtere Fehler-Levels
            If MaximumErrorShown < eState Then
                Output = sText
                Exit Function
            End If

            ' Filtere Debug-Modes
            If Len(sDebugMode) > 0 Then
                ' InStr matches a substring, so a mode "ab" passes only when "ab" occurs in that
                ' order in mDebugMode; with no mode set at all, InStr returns 0 and the message is
                ' dropped.
                If InStr(mDebugMode, sDebugMode) <= 0 Then
                    Output = sText
                    Exit Function
                End If
            Else
                ' A message without a debug mode gets a single space, which then appears as its
                ' debug column text.
                sDebugMode = " "
            End If

            ' Zähle Errors. Einfaches Array rumhampeln ist sicherer
            ErrorMessages(eState) += 1

            ' OUTPUT to statusbar ...
            If mLogWhere And Media.StatusBar Or eState And ErrorStates.ES_Statusbar Then
                ' The test above is taken when the StatusBar target is on or the message is
                ' ES_Statusbar. The label is optional; the event below is raised either way.
                If mStatusBar IsNot Nothing Then
                    ' Text auf statusbar aufsplitten, OK wäre hier ein ToolTip
                    If mMaxStatusBarLength > 0 Then
                        If sText.Length > mMaxStatusBarLength Then
                            ' Example: with a limit of 20 and a 30-character text, the first 18
                            ' characters plus "..." are shown, 21 characters in all.
                            mStatusBar.Text = sText.Substring(0, mMaxStatusBarLength - 2) & "..."
                            ' Mehrzahl von Mitteilungen loggen(bericht liegt im Logfile)...
                        Else
                            mStatusBar.Text = sText
                        End If
                    Else
                        mStatusBar.Text = sText
                    End If
                End If

                RaiseEvent DisplayStatusbar(sText)

                ' Lets the label repaint while the calling code is still busy on the UI thread.
                Application.DoEvents()

                ' Logging ENDE bei nur einer Statusanzeige
                If eState = ErrorStates.ES_Statusbar Then Exit Function
            End If

            ' Use MessageBox ...
            If (mLogWhere And Media.MessageBox) <> 0 Or eState = ErrorStates.ESI_MessageBox Then
                ' Shown for the MessageBox target or for ESI_MessageBox, matched by equality. The
                ' dialog is modal, so the entry is listed and written only after the user presses
                ' OK.
                MessageBox.Show(sText, My.Application.Info.ProductName, MessageBoxButtons.OK)
            End If

            ' The header is logged by calling Output again at ES_General. mstrFirstMessage is
            ' cleared first so the nested call does not recurse, and the references are blanked
            ' and restored so the header row carries none. If ES_General is above the current
            ' maximum, the header is dropped but still cleared.
            If Len(mstrFirstMessage) > 0 Then
                Dim svRef1, svRef2, firstMessage As String
                firstMessage = mstrFirstMessage
                mstrFirstMessage = ""
                svRef1 = msReference1
                svRef2 = msReference2
                msReference1 = ""
                msReference2 = ""
                Output(firstMessage, ErrorStates.ES_General)
                msReference1 = svRef1
                msReference2 = svRef2
            End If


            ' The entry is built only after all filters, so its time is that of the message
            ' actually written.
            TextOut = New Entry
            TextOut.eState = eState
            TextOut.oTime = Now
            ' For example ES_Warning becomes "Warning"; this text is also the XML element name and
            ' the value the sheet compares when escalating severity.
            TextOut.sSeverity = ErrorLevelName(eState)
            TextOut.sDebug = sDebugMode
            TextOut.sRef1 = msReference1
            TextOut.sRef2 = msReference2
            TextOut.sText = sText

            OutputIntern(TextOut)

        Catch ex As Exception
            ' Exceptions are kept from the caller and only printed to the debug output.
            Debug.Print(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Logs the full exception text, stack trace included, at ES_Tracking and returns only
    ''' ex.Message for the caller to show.
    ''' </summary>
    Public Function ExceptionHandler(ByVal ex As Exception, Optional ByVal sHeader As String = "") As String
        ' simply a trimmed wrapper

        If sHeader.Length > 0 Then
            ' Example: "Load" becomes "Load: " and "Load:" is kept as is; a header like "Load: "
            ' passes the trimmed test and is also kept unchanged.
            If Not sHeader.Trim.EndsWith(":") Then
                sHeader = sHeader & ": "
            End If
            Output(sHeader & ex.ToString, ErrorStates.ES_Tracking)
        Else
            Output(ex.ToString, ErrorStates.ES_Tracking)
        End If

        ExceptionHandler = ex.Message
    End Function

    ''' <summary>
    ''' The columns are rebuilt only when the value changes; rebuilding re-applies widths, so hidden
    ''' columns are set to zero width.
    ''' </summary>
    Public Property LogFields() As Fields
        Get
            LogFields = mLogFields
        End Get
        Set(ByVal value As Fields)
            If mLogFields <> value Then
                mLogFields = value
                CreateColumns(lstLog)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting a path truncates that file and replays the listed entries into it. Setting the same
    ''' path again, in any letter case, only switches the File flag and keeps the file contents.
    ''' </summary>
    Public Property LogPath() As String
        Get
            LogPath = mLogPath
        End Get
        Set(ByVal value As String)
            ' Set event
            ' tauschen nichts aus ...
            If mLogPath IsNot Nothing Then
                ' Comparison ignores letter case, so "Log.txt" and "log.txt" count as the same
                ' file.
                If value.ToLower = mLogPath.ToLower Then
                    ' auf leer löschen
                    If value.Length = 0 Then
                        mLogWhere = mLogWhere And Not Media.File
                    Else
                        mLogWhere = mLogWhere Or Media.File
                    End If
                    Exit Property
                End If
            End If

            mLogPath = value

            If mLogPath.Length = 0 Then
                mLogWhere = mLogWhere And Not Media.File
            Else
                ' Datei dimensionieren, evtl noch anlegen...
                Try
                    ' Writing an empty string with append False creates or truncates the file; if
                    ' this fails the File flag is cleared and the exception is logged through
                    ' ExceptionHandler to the remaining targets.
                    My.Computer.FileSystem.WriteAllText(mLogPath, "", False)
                    mLogWhere = mLogWhere Or Media.File
                    ' The File flag must already be set here, because CopyFirstLines keeps only
                    ' the target bit that is both passed in and on in mLogWhere.
                    CopyFirstLines(Media.File)
                    mbLogSaved = True
                Catch ex As Exception
                    mLogWhere = mLogWhere And Not Media.File
                    ExceptionHandler(ex)
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' The parameters are read only by the setter: sStrViewLogfile is written raw after the XML
    ''' declaration, and a non-empty sHeader replaces the generated HEADER element. Unlike LogPath,
    ''' earlier entries are not replayed into the new XML file.
    ''' </summary>
    Default Public Property XMLLogPath(ByVal sStrViewLogfile As String, Optional ByVal sHeader As String = "") As String
        Get
            XMLLogPath = mXmlLogPath
        End Get
        Set(ByVal value As String)
            ' Set event
            ' tauschen nichts aus ...
            If mXmlLogPath IsNot Nothing Then
                ' Same path in any letter case only switches the XMLFile flag; no header or
                ' closing tags are written.
                If value.ToLower = mXmlLogPath.ToLower Then
                    ' auf leer löschen
                    If value.Length = 0 Then
                        mLogWhere = mLogWhere And Not Media.XMLFile
                    Else
                        mLogWhere = mLogWhere Or Media.XMLFile
                    End If
                    Exit Property
                End If
            End If

            ' Closes the previous file's ENTRIES and LOGFILE elements before switching, so each
            ' file gets a matching pair of opening and closing tags.
            If mXmlLogPath IsNot Nothing AndAlso mXmlLogPath.Length > 0 Then
                ' Closing tags
                Dim xmlLogBody As Text.StringBuilder = New Text.StringBuilder
                xmlLogBody.AppendLine("</ENTRIES>")
                xmlLogBody.AppendLine("</LOGFILE>")

                My.Computer.FileSystem.WriteAllText(mXmlLogPath, xmlLogBody.ToString, True)
            End If

            mXmlLogPath = value

            ' An empty path only turns the XML target off; the previous file was closed above.
            If mXmlLogPath.Length = 0 Then
                mLogWhere = mLogWhere And Not Media.XMLFile
            Else
                ' create header of XML file
                Dim xmlLogBody As Text.StringBuilder = New Text.StringBuilder
                xmlLogBody.AppendLine("<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "UTF-8" & Chr(34) & "?>")
                xmlLogBody.AppendLine("<!-- Created by XMLErrorLogging 1.0 -->")
                If sStrViewLogfile.Length > 0 Then
                    xmlLogBody.AppendLine(sStrViewLogfile)
                End If
                xmlLogBody.AppendLine("<LOGFILE>")
                If sHeader.Length > 0 Then
                    ' Overwrite Header
                    xmlLogBody.AppendLine(sHeader)
                Else
                    Dim os As OperatingSystem = Environment.OSVersion
                    ' The version is written as Major.Minor.Revision.Build, so the revision comes
                    ' before the build number here. Path and application path are escaped with
                    ' formatXMLText; the OS text is not.
                    xmlLogBody.AppendLine("<HEADER date=" & Chr(34) & DateAsString(Now) & Chr(34) & " path=" & Chr(34) & formatXMLText(value) & Chr(34) & " OS=" & Chr(34) & os.ToString() & Chr(34) & " app=" & Chr(34) & formatXMLText(My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName) & Chr(34) & " ver=" & Chr(34) & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Revision & "." & My.Application.Info.Version.Build & Chr(34) & ">")
                    xmlLogBody.AppendLine("</HEADER>")
                End If
                xmlLogBody.AppendLine("")
                xmlLogBody.AppendLine("<ENTRIES>")

                ' Appends, so a file that already exists keeps its earlier content ahead of the
                ' new header.
                My.Computer.FileSystem.WriteAllText(mXmlLogPath, xmlLogBody.ToString, True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter always replays the listed entries; call SetExcelSheet with False to attach a
    ''' sheet without them.
    ''' </summary>
    Public Property ExcelSheet() As Object
        Get
            ExcelSheet = mExcelSheet
        End Get
        Set(ByVal value As Object)
            SetExcelSheet(value, True)
        End Set
    End Property

    ''' <summary>
    ''' Attaching a sheet resets mlCurRow to the start row and clears the sheet from that row down,
    ''' so logging starts on empty rows. Passing Nothing turns the Sheet target off and leaves
    ''' mlCurRow where it was.
    ''' </summary>
    Public Sub SetExcelSheet(ByVal oSheet As Object, Optional ByVal AddFirstLines As Boolean = True)
        mExcelSheet = oSheet

        If mExcelSheet Is Nothing Then
            mLogWhere = mLogWhere And Not Media.Sheet
        Else
            mLogWhere = mLogWhere Or Media.Sheet
            ' initialze mlCurRow
            mlCurRow = mlStartRow
            'Löschen der Informationen oberhalb der Lognachricht.
            If mlStartRow > 0 And Not mExcelSheet Is Nothing Then
                ClearSheet(mExcelSheet, mlStartRow, True)
            End If
            ' The replay runs with only the Sheet target on, so the file, XML file and list do not
            ' receive the old entries again.
            If AddFirstLines Then CopyFirstLines(Media.Sheet)
        End If
    End Sub

    ''' <summary>
    ''' The getter turns the masked bit into a Boolean, so any nonzero result reads as True.
    ''' </summary>
    Public Property LogForm() As Boolean
        Get
            LogForm = mLogWhere And Media.Form
        End Get
        Set(ByVal value As Boolean)
            If value Then
                mLogWhere = mLogWhere Or Media.Form
            Else
                mLogWhere = mLogWhere And Not Media.Form
            End If
        End Set
    End Property

    Public Property LogSp3d() As Boolean
        Get
            LogSp3d = mLogWhere And Media.Sp3dErrorlog
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                mLogWhere = mLogWhere Or Media.Sp3dErrorlog
            Else
                mLogWhere = mLogWhere And Not Media.Sp3dErrorlog
            End If
        End Set
    End Property

    ''' <summary>
    ''' Attaching a label does not turn the StatusBar target on; only removing it turns the target
    ''' off. ES_Statusbar messages still reach an attached label without the flag.
    ''' </summary>
    Public Property Statusbar() As ToolStripStatusLabel
        Get
            Statusbar = mStatusBar
        End Get
        Set(ByVal value As ToolStripStatusLabel)
            mStatusBar = value
            If value Is Nothing Then
                mLogWhere = mLogWhere And Not Media.StatusBar
            End If
        End Set
    End Property

    ''' <summary>
    ''' Set before the first Output call to replace the header; an empty string suppresses it.
    ''' </summary>
    Public Property FirstMessage() As String
        Get
            FirstMessage = mstrFirstMessage
        End Get
        Set(ByVal value As String)
            mstrFirstMessage = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the row clears the sheet from that row down but does not move mlCurRow; attaching a
    ''' sheet afterwards does.
    ''' </summary>
    Public Property ExcelStartRow() As Integer
        Get
            ExcelStartRow = mlStartRow
        End Get
        Set(ByVal value As Integer)
            mlStartRow = value
            If mlStartRow > 0 And Not mExcelSheet Is Nothing Then
                ClearSheet(mExcelSheet, mlStartRow, True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' An index of 1 selects the first reference; any other value selects the second.
    ''' </summary>
    Public Property Reference(ByVal i As Integer) As String
        Get
            If i = 1 Then
                Return msReference1
            Else
                Return msReference2
            End If
        End Get

        Set(ByVal value As String)
            ' A changed reference closes the current sheet row in multi-column mode. If the row
            ' has no text yet (bStartNewRow True) the row number stays, so several reference
            ' changes in a row do not leave empty rows.
            If (i = 1 And value <> msReference1) Or (i <> 1 And value <> msReference2) Then
                ' neue Reference, neue Row
                If bMultiColumns Then
                    If Not bStartNewRow Then
                        mlCurRow += 1
                    End If
                    bStartNewRow = True
                End If
            End If

            If i = 1 Then
                msReference1 = value
            Else
                msReference2 = value
            End If
        End Set
    End Property

    Public ReadOnly Property Header() As String
        Get
            ' Product name, full version, the COMPUTERNAME environment variable and the current
            ' time; read each time, so the time changes on every call.
            Return My.Application.Info.ProductName & " " & My.Application.Info.Version.ToString & " at " & Environ("COMPUTERNAME") & " " & Now
        End Get
    End Property

    ''' <summary>
    ''' The counters are indexed by enum value. An index outside the array is caught: the getter
    ''' then returns 0 and the setter does nothing.
    ''' </summary>
    Public Property ErrorMessages(ByVal iErr As ErrorStates) As Integer
        Get
            Try
                ErrorMessages = mErrorMessages(iErr)
            Catch ex As Exception
                Debug.Print(ex.ToString)
                ErrorMessages = 0
            End Try

        End Get
        Set(ByVal value As Integer)
            Try
                mErrorMessages(iErr) = value
            Catch ex As Exception
                Debug.Print(ex.ToString)
            End Try

        End Set
    End Property

    ''' <summary>
    ''' A negative level means the current maximum. With bShort the name is cut to three upper-case
    ''' letters, e.g. "Warning" becomes "WAR". A value with no enum name, such as 3, gives its
    ''' number as text.
    ''' </summary>
    Public ReadOnly Property ErrorLevelName(Optional ByVal lLevel As ErrorStates = -1, Optional ByVal bShort As Boolean = False) As String
        Get
            ' Rückgebe der Loggingstufe als String. Nimmt nicht elegant ES_ weg ...

            If lLevel < 0 Then
                lLevel = MaximumErrorShown
            End If

            Dim sName As String = lLevel.ToString.Replace("ES_", "")
            If bShort Then
                ' only first 3 letters
                sName = UCase(Strings.Left(sName, 3))
            End If
            Return sName
        End Get
    End Property

    ''' <summary>
    ''' Reading gives the name of the current maximum, e.g. "Logfile"; writing accepts anything
    ''' ErrorLevelNumber understands.
    ''' </summary>
    Public Property ErrorLevel() As String
        Get
            ErrorLevel = ErrorLevelName()
        End Get

        Set(ByVal value As String)
            MaximumErrorShown = ErrorLevelNumber(value)
        End Set
    End Property

    ''' <summary>
    ''' Text of three or more characters is matched as a substring of the enum names in ascending
    ''' value order, so "warn" gives ES_Warning and "err" gives ES_Error. "logging" matches no name
    ''' and is caught by the Select Case. A number is returned as given, e.g. "256" gives ES_Logfile
    ''' and "11" gives 11; zero, a negative number or unreadable text falls back to ES_Tracking.
    ''' </summary>
    Public Shared Function ErrorLevelNumber(ByRef sName As String) As ErrorStates
        ' Kann ErrorStates als Text durch Anfangsbuschstaben oder als Zahl übergeben werden.

        ' find things with E = Error *and* W = Warnings ...
        Dim iErrState As ErrorStates
        If sName.Length >= 3 Then
            For Each iErrState In [Enum].GetValues(GetType(ErrorStates))
                If iErrState.ToString.ToLower.Contains(sName.ToLower) Then Return iErrState
            Next
        End If

        ' check common short names
        Select Case sName.ToLower
            Case "fatal"
                Return ErrorStates.ES_Fatal
            Case "error"
                Return ErrorStates.ES_Error
            Case "warning"
                Return ErrorStates.ES_Warning
            Case "tracking"
                Return ErrorStates.ES_Tracking
            Case "debug"
                Return ErrorStates.ES_Debug
            Case "informational"
                Return ErrorStates.ES_Informational
            Case "logfile", "logging"
                Return ErrorStates.ES_Logfile
            Case Else
                ' try something like "11"
                Dim l As Integer = -1
                Try
                    l = CInt(sName)
                Catch ex As Exception
                    ' no problem if l = -1 ...
                End Try
                If l <= 0 Then Return ErrorStates.ES_Tracking
                Return l
        End Select
    End Function

    ''' <summary>
    ''' Names come in ascending value order:
    ''' "Statusbar|General|Tracking|Fatal|Error|Warning|Informational|Logfile|Debug" with the
    ''' default separator.
    ''' </summary>
    Public Shared Function ErrorLevelNames(Optional ByVal Separator As String = "|") As String
        ' enumerate all ErrorStates, remove ES_ -> Combine with Separator
        Dim Names As Text.StringBuilder = New Text.StringBuilder
        Dim iErrState As ErrorStates
        For Each iErrState In [Enum].GetValues(GetType(ErrorStates))
            Dim Name As String = iErrState.ToString
            If Name.StartsWith("ES_") Then
                If Names.Length > 0 Then Names.Append(Separator)
                Names.Append(Name.Substring(3))
            End If
        Next
        Return Names.ToString
    End Function

    ''' <summary>
    ''' The setter stores the expanded form, so "a-c" is read back as "abc".
    ''' </summary>
    Public Property DebugMode() As String
        ' Fehlermeldungen Ausgeben, wenn der letzte Buchstabe oder der des sDebugMode in mDebugMode auftaucht ...
        ' indem 1. Buchstabe streichen, Rest auffüllen

        Get
            DebugMode = mDebugMode
        End Get

        Set(ByVal value As String)
            mDebugMode = expandDebugMode(value)
        End Set
    End Property

    ''' <summary>
    ''' Tests a single letter against the expanded debug modes.
    ''' </summary>
    Public Function DebugSet(ByVal sChar As Char) As Boolean
        DebugSet = InStr(mDebugMode, sChar) > 0
    End Function

    ''' <summary>
    ''' Writes one line per tagged list row; the extra rows for long or multi-line text are skipped
    ''' because their entry already holds the whole text. The file is overwritten, and the order is
    ''' date, debug, severity and ": ", which differs from the layout OutputIntern appends to the
    ''' log file. Returns False and prints the error on failure.
    ''' </summary>
    Public Function SaveToFile(ByRef sPath As String) As Boolean
        Dim iLine As Integer
        Dim entry As Entry
        Dim strLine As Text.StringBuilder

        ' Write out file
        Try
            ' sende Wert in lstError
            Using lsr As New IO.StreamWriter(sPath)
                For iLine = 0 To lstLog.Items.Count - 1
                    If Not lstLog.Items(iLine).Tag Is Nothing Then
                        entry = CType(lstLog.Items(iLine).Tag, Entry)
                        strLine = New Text.StringBuilder
                        If (mLogFields And Fields.DateTime) <> 0 Then
                            strLine.Append(DateAsString(entry.oTime))
                            strLine.Append(" ")
                        End If
                        If (mLogFields And Fields.Debug) <> 0 Then
                            strLine.Append(entry.sDebug)
                            strLine.Append(" ")
                        End If
                        If (mLogFields And Fields.Severity) <> 0 Then
                            strLine.Append(entry.sSeverity)
                            strLine.Append(": ")
                        End If

                        If (mLogFields And Fields.Reference1) <> 0 Then
                            strLine.Append(entry.sRef1)
                            strLine.Append(vbTab)
                        End If

                        If (mLogFields And Fields.Reference2) <> 0 Then
                            strLine.Append(entry.sRef2)
                            strLine.Append(vbTab)
                        End If

                        strLine.Append(entry.sText)

                        lsr.WriteLine(strLine.ToString)
                    End If
                Next
            End Using
            mbLogSaved = True
            SaveToFile = True
        Catch ex As Exception
            Debug.Print(ex.Message)
            SaveToFile = False
        End Try

    End Function

    ''' <summary>
    ''' A modal request hides the form first, because ShowDialog needs an invisible form. A hidden
    ''' form is shown modeless, falling back to modal if Show fails; a visible form is brought to
    ''' the top. "No messages." is returned only for a hidden form with an empty list, a modal
    ''' request on an empty list included.
    ''' </summary>
    Public Function ShowLog(Optional ByVal bModal As Boolean = False) As String
        ' bereitet den LOG im Dialog auf ...
        ShowLog = ""

        If bModal And lstLog.Items.Count > 0 Then
            Try
                Me.Visible = False
                ShowDialog()
            Catch ex As Exception
                Debug.Print(ex.Message)
            End Try
            ShowLog = ""
        ElseIf Not Me.Visible Then
            If lstLog.Items.Count > 0 Then
                Try
                    ' as Dialog ...
                    Show()
                Catch ex As Exception
                    Try
                        ShowDialog()
                    Catch ex2 As Exception
                        Debug.Print(ex2.Message)
                    End Try
                End Try
            Else
                ShowLog = "No messages."
                Exit Function
            End If
        Else
            Me.SetTopLevel(True)
            ShowLog = ""
        End If

    End Function

    ''' <summary>
    ''' Each line of the file becomes its own ES_Informational entry, with the current references. A
    ''' missing file is reported at the default ES_Warning level, a read error at ES_Error.
    ''' </summary>
    Public Sub AddFile(ByRef sPath As String)
        ' Adds an external file (XML/Schema) to the logfile and file on disk
        Try
            ' sende Wert in lstError
            If Not System.IO.File.Exists(sPath) Then
                Output("Cannot find file: " & sPath)
                Exit Sub
            End If
            Using lsr As New IO.StreamReader(sPath)
                Dim line As String = lsr.ReadLine()

                While Not line Is Nothing
                    Output(line, ErrorStates.ES_Informational)
                    line = lsr.ReadLine()
                End While
            End Using
        Catch ex As Exception
            Output("Error reading file: " & sPath & ": " & ex.Message, ErrorStates.ES_Error)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the summary only if at least one of the four counters is above zero. Counts are
    ''' right-aligned to eight characters, e.g. 3 becomes seven spaces and "3". The summary lines
    ''' raise the Informational count themselves.
    ''' </summary>
    Public Sub ErrorStatistic()
        'gib mir eine Übersicht der Fehler
        If (ErrorMessages(ErrorStates.ES_Fatal) > 0 Or ErrorMessages(ErrorStates.ES_Error) > 0) Or _
            ErrorMessages(ErrorStates.ES_Warning) > 0 Or _
            ErrorMessages(ErrorStates.ES_Tracking) > 0 Then
            Output("Error Messages:", ErrorStates.ES_Informational)

            If ErrorMessages(ErrorStates.ES_Fatal) > 0 Then Output(fixRight(ErrorMessages(ErrorStates.ES_Fatal), 8, " ") & " Fatal Errors.", ErrorStates.ES_Informational)
            If ErrorMessages(ErrorStates.ES_Error) > 0 Then Output(fixRight(ErrorMessages(ErrorStates.ES_Error), 8, " ") & " Errors.", ErrorStates.ES_Informational)
            If ErrorMessages(ErrorStates.ES_Tracking) > 0 Then Output(fixRight(ErrorMessages(ErrorStates.ES_Tracking), 8, " ") & " Tracking Errors(Program Aborts).", ErrorStates.ES_Informational)
            If ErrorMessages(ErrorStates.ES_Warning) > 0 Then Output(fixRight(ErrorMessages(ErrorStates.ES_Warning), 8, " ") & " Warnings.", ErrorStates.ES_Informational)

            Output("---------------------------------------------------------------", ErrorStates.ES_Informational)
        End If
    End Sub

    ''' <summary>
    ''' The setter rebuilds columns, but CreateColumns adds headers only to an empty list view, so
    ''' the two reference headers are renamed directly at indices 3 and 4.
    ''' </summary>
    Public Property ReferenceText(ByVal iPos As Integer) As String
        ' Obtains or sets the name of the ListBox columne headers.
        Get
            Return IIf(iPos = 1, Me.msReference1Text, msReference2Text)
        End Get
        Set(ByVal value As String)
            If iPos = 1 Then
                Me.msReference1Text = value
            Else
                msReference2Text = value
            End If
            CreateColumns(Me.lstLog)
            With Me.lstLog.Columns
                .Item(3).Text = msReference1Text
                .Item(4).Text = msReference2Text
            End With
        End Set
    End Property

    ''' <summary>
    ''' Saves the list only when entries exist and no log file target is on, to the TEMP folder
    ''' under the assembly name with ".log". Any failure is ignored.
    ''' </summary>
    Public Sub FinalSave()
        Try
            If Me.lstLog.Items.Count > 0 AndAlso (Me.mLogWhere And Media.File) = 0 Then
                ' save log if not already stored
                Me.SaveToFile(Environ("TEMP") & "\" & My.Application.Info.AssemblyName & ".log")
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' True when Output would accept a message of this level, ignoring debug-mode filtering.
    ''' </summary>
    Public Function ShowLevel(ByVal testLevel As ErrorStates) As Boolean
        ShowLevel = testLevel <= MaximumErrorShown
    End Function


    ''' <summary>
    ''' Used for XML attribute values and element text. Example: "a&lt;b" becomes "a&amp;lt;b" and
    ''' "a&amp;b" becomes "a&amp;amp;b".
    ''' </summary>
    Public Shared Function formatXMLText(ByRef strInput As String) As String
        ' Format to XML Code
        formatXMLText = strInput

        ' "&" must be replaced first. Otherwise the ampersands in "&lt;" and the others would be
        ' escaped again into "&amp;lt;".
        formatXMLText = Replace(formatXMLText, "&", "&amp;")
        formatXMLText = Replace(formatXMLText, "<", "&lt;")
        formatXMLText = Replace(formatXMLText, ">", "&gt;")
        formatXMLText = Replace(formatXMLText, Chr(34), "&quot;")
        formatXMLText = Replace(formatXMLText, "'", "&apos;")
        ' German letters become numeric references, for example "ä" becomes "&#228;".
        formatXMLText = Replace(formatXMLText, "ä", "&#228;")
        formatXMLText = Replace(formatXMLText, "Ä", "&#196;")
        formatXMLText = Replace(formatXMLText, "ö", "&#246;")
        formatXMLText = Replace(formatXMLText, "Ö", "&#214;")
        formatXMLText = Replace(formatXMLText, "ü", "&#252;")
        formatXMLText = Replace(formatXMLText, "Ü", "&#220;")
        formatXMLText = Replace(formatXMLText, "ß", "&#223;")
        formatXMLText = Replace(formatXMLText, "§", "&#167;")
        formatXMLText = Replace(formatXMLText, "°", "&#176;")
    End Function

    ''' <summary>
    ''' Frame 0 is this function, so frame 1 is its caller. When file and line information is
    ''' available the result is "name, File: path, Line: n"; otherwise only the caller's method name
    ''' is returned.
    ''' </summary>
    Public Shared Function CodePosition() As String
        Dim stMessage As New Diagnostics.StackTrace(True)
        Dim codeFile As String
        Dim lineCode As Integer
        Dim funcCode As String

        funcCode = stMessage.GetFrame(1).GetMethod.Name
        codeFile = stMessage.GetFrame(1).GetFileName
        lineCode = stMessage.GetFrame(1).GetFileLineNumber

        If lineCode <> 0 Or codeFile IsNot Nothing Then
            Return funcCode & ", File: " & codeFile & ", Line: " & lineCode
        End If

        Return funcCode
    End Function

    ''' <summary>
    ''' Tries a fixed key path under the current user hive, then the local machine hive, then both
    ''' again under Wow6432Node, and stops at the first key that opens. The key's default value is
    ''' returned, or an empty string when no key is found.
    ''' </summary>
    Public Shared Function FindSP3dVersion(Optional ByRef TaskName As String = "ProductVersion") As String
        ' Finds information in registry

        FindSP3dVersion = ""
        Dim keySoftware As Microsoft.Win32.RegistryKey = Nothing
        Try
            keySoftware = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Intergraph\SP3D\Core\Version")
        Catch ex As Exception
            ' Practically not possible. Just to confirm it cannot happen ... 
        End Try
        If keySoftware Is Nothing Then
            Try
                ' then try the local machine
                keySoftware = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Intergraph\SP3D\Core\Version")
            Catch ex As Exception
                ' Practically not possible. Just to confirm it cannot happen ... 
            End Try
        End If
        If keySoftware Is Nothing Then
            Try
                ' 32 bit registry view
                keySoftware = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Wow6432Node\Intergraph\SP3D\Core\Version")
            Catch ex As Exception
                ' Practically not possible. Just to confirm it cannot happen ... 
            End Try
        End If
        If keySoftware Is Nothing Then
            Try
                ' 32 bit registry view
                keySoftware = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\Intergraph\SP3D\Core\Version")
            Catch ex As Exception
                ' Practically not possible. Just to confirm it cannot happen ... 
            End Try
        End If

        If keySoftware IsNot Nothing Then
            FindSP3dVersion = keySoftware.GetValue("")
            keySoftware.Close()
        End If

        Return FindSP3dVersion
    End Function

    ''' <summary>
    ''' Pads on the left with the first character of sFill to lSize characters; longer input is
    ''' returned unchanged. Example: "42", 5, "0" gives "00042".
    ''' </summary>
    Public Shared Function fixRight(ByVal Inp As String, ByRef lSize As Integer, ByRef sFill As String) As String
        If Len(Inp) >= lSize Then
            fixRight = Inp
        Else
            fixRight = Strings.Right(New String(CChar(sFill), lSize) + Inp, lSize)
        End If
    End Function

    Public Shared Function expandDebugMode(ByRef sIn As String) As String
        ' Debug-Bereiche zusammen fügen. Zeichen von ... bis werden eingefügt
        Dim Start, sEnd As String
        Dim sFill As String
        expandDebugMode = sIn

        ' Each "-" between two characters is replaced by the characters between them, so "a-d"
        ' gives "abcd". A descending pair or a leading or trailing "-" only loses the dash, so
        ' "d-a" gives "da".
        Dim o As Integer = InStr(expandDebugMode, "-")
        While o > 0
            Start = If(o > 1, Mid(expandDebugMode, o - 1, 1), "")
            sEnd = Mid(expandDebugMode, o + 1, 1)
            ' Single-character strings are compared, so "a-c" moves Start from "a" to "b", adds
            ' "b" and stops at "c", giving "abc". The dash search restarts on the new string, so
            ' "a-c-e" gives "abcde".
            If Start <> "" And sEnd <> "" And Start < sEnd Then
                Start = Chr(Asc(Start) + 1)
                sFill = ""
                While Start < sEnd
                    sFill = sFill & Start
                    Start = Chr(Asc(Start) + 1)
                End While
            Else
                sFill = ""
            End If
            ' Removes the dash and inserts the filled characters in its place; both end characters
            ' stay where they were.
            expandDebugMode = Strings.Left(expandDebugMode, o - 1) & sFill & Mid(expandDebugMode, o + 1)
            o = InStr(expandDebugMode, "-")
        End While
    End Function

    ''' <summary>
    ''' Zero-padded year/month/day with a 24-hour time, so the text is of fixed width and text order
    ''' matches time order.
    ''' </summary>
    Public Shared Function DateAsString(ByVal dd As DateTime, Optional ByVal bAndTime As Boolean = True) As String
        DateAsString = dd.Year.ToString("0000") & "/" & dd.Month.ToString("00") & "/" & dd.Day.ToString("00")
        If bAndTime Then
            DateAsString = DateAsString & " " & dd.Hour.ToString("00") & ":" & dd.Minute.ToString("00") & ":" & dd.Second.ToString("00")
        End If
    End Function

    ''' <summary>
    ''' ByRef arguments are not changed here. If the search throws, for instance because it finds
    ''' nothing on an empty sheet, the method returns without clearing.
    ''' </summary>
    Public Shared Sub ClearSheet(ByRef oSheet As Object, ByRef lStartRow As Integer, Optional ByRef blnDelete As Boolean = True)
        ' clears the rows from lStartRow up to the last used row
        Dim LastRow As Integer

        Try
            With oSheet.Cells.Find("*", oSheet.Range("A1"), , , 1, 2)
                LastRow = .Row
            End With
        Catch ex As Exception
            Exit Sub
        End Try

        If LastRow >= lStartRow Then
            ' The row range is built as text, e.g. rows 4 to 120 become "4:120".
            oSheet.Rows(lStartRow & ":" & LastRow).Clear()
            'entfernt alle Informationen über lStartRow
            If blnDelete Then
                ' Deleting shifts any rows below the range up, instead of leaving blank rows
                ' behind.
                oSheet.Rows(lStartRow & ":" & LastRow).Delete()
                'Löscht die Datensätze ab lStartRow
            End If
        End If
    End Sub

    ''' <summary>
    ''' Columns are added only while the list view has none, so later calls keep existing headers
    ''' and only redo widths.
    ''' </summary>
    Private Sub CreateColumns(ByVal olistView As ListView)
        Dim lCol As Integer

        ' Prepare ListBox Look and Feel
        olistView.View = View.Details
        olistView.FullRowSelect = True

        With olistView.Columns
            If .Count = 0 Then
                .Clear()
                .Add("Date")
                .Add("Severity")
                .Add("Debug")
                .Add(msReference1Text)
                .Add(msReference2Text)
                .Add("Text")
            End If
        End With

        ' Set Fields to AutoSize
        For lCol = 0 To olistView.Columns.Count - 1
            ' A width of -2 makes the ListView size the column to fit its header.
            olistView.Columns(lCol).Width = -2
        Next
        ' toggle fields visibility via LogFields
        If (mLogFields And Fields.Severity) = 0 Then
            ' Hidden fields get width 0. The date and text columns are not switched by LogFields
            ' here.
            olistView.Columns(1).Width = 0
        End If
        If (mLogFields And Fields.Debug) = 0 Then
            olistView.Columns(2).Width = 0
        End If
        If (mLogFields And Fields.Reference1) = 0 Then
            olistView.Columns(3).Width = 0
        End If
        If (mLogFields And Fields.Reference2) = 0 Then
            olistView.Columns(4).Width = 0
        End If
    End Sub

    ''' <summary>
    ''' The replayed entries keep their original time, severity and references.
    ''' </summary>
    Private Sub CopyFirstLines(ByVal eTarget As Media)
        Dim i As Integer
        Dim svWhere As Media
        Const toClear As Integer = Media.Form
        Dim entry As Entry

        svWhere = mLogWhere

        ' Only eTarget, the target just added, stays on during the replay, so the other targets
        ' do not receive the entries twice. Form is cleared so the entries being read from lstLog
        ' are not added to it again. The saved targets are restored afterwards.
        mLogWhere = mLogWhere And eTarget And Not toClear

        ' Every tagged entry is written again, so a new log file or an attached sheet also
        ' receives the earlier entries.
        For i = 0 To lstLog.Items.Count - 1
            entry = CType(lstLog.Items(i).Tag, Entry)
            If entry IsNot Nothing Then
                OutputIntern(entry)
            End If
        Next

        mLogWhere = svWhere
    End Sub

    ''' <summary>
    ''' Writes one Entry to each active target among list, sheet, text file and XML file; the status
    ''' bar and message box are handled earlier in Output.
    ''' </summary>
    Private Sub OutputIntern(ByVal oEntry As Entry)
        Dim lsr As Integer
        Dim bLogged As Boolean = False  ' indicates whether error has been reported ever ...
        Dim sDate As String = DateAsString(oEntry.oTime)

        ' create message for listbox
        If (mLogWhere And Media.Form) <> 0 Then
            Dim lstEntry As ListViewItem
            Dim arrText As String()

            ' Empty text still gives one row with an empty text column.
            If Len(oEntry.sText) = 0 Then
                ReDim arrText(0)
                arrText(0) = ""
            Else
                ' Splits only on carriage return plus line feed, so a bare line feed stays inside
                ' one row.
                arrText = Split(oEntry.sText, vbNewLine)
            End If

            With lstLog.Items
                ' Only this first row gets the date and the Tag; the rows added below have empty
                ' text and a Nothing Tag, which SaveToFile, CopyFirstLines and the time sort rely
                ' on.
                lstEntry = .Add(sDate)
                lstEntry.Tag = oEntry

                Dim strLine As String = arrText(0)
                Dim strRemain As String = ""
                ' Each row shows at most 259 characters; a 600-character line becomes rows of 259,
                ' 259 and 82 characters.
                If strLine.Length > 259 Then
                    ' handle long lines
                    strRemain = strLine.Substring(259)
                    strLine = strLine.Substring(0, 259)
                End If
                With lstEntry
                    .SubItems.Add(oEntry.sSeverity)
                    .SubItems.Add(oEntry.sDebug)
                    .SubItems.Add(oEntry.sRef1)
                    .SubItems.Add(oEntry.sRef2)
                    .SubItems.Add(strLine)
                End With

                While strRemain.Length > 0
                    ' print remainder in next lines
                    If strRemain.Length > 259 Then
                        strLine = strRemain.Substring(0, 259)
                        strRemain = strRemain.Substring(259)
                    Else
                        strLine = strRemain
                        strRemain = ""
                    End If
                    lstEntry = .Add("")
                    lstEntry.Tag = Nothing
                    With lstEntry
                        .SubItems.Add("")
                        .SubItems.Add("")
                        .SubItems.Add("")
                        .SubItems.Add("")
                        .SubItems.Add(strLine)
                    End With
                End While

                ' Each further line of the text starts its own untagged row and is split by the
                ' same 259-character rule.
                For lsr = 1 To UBound(arrText)
                    strLine = arrText(lsr)
                    strRemain = ""
                    If strLine.Length > 259 Then
                        ' handle long lines
                        strRemain = strLine.Substring(259)
                        strLine = strLine.Substring(0, 259)
                    End If
                    lstEntry = .Add("")
                    lstEntry.Tag = Nothing
                    With lstEntry
                        .SubItems.Add("")
                        .SubItems.Add("")
                        .SubItems.Add("")
                        .SubItems.Add("")
                        .SubItems.Add(strLine)
                    End With

                    While strRemain.Length > 0
                        ' print remainder in next lines
                        If strRemain.Length > 259 Then
                            strLine = strRemain.Substring(0, 259)
                            strRemain = strRemain.Substring(259)
                        Else
                            strLine = strRemain
                            strRemain = ""
                        End If
                        lstEntry = .Add("")
                        lstEntry.Tag = Nothing
                        With lstEntry
                            .SubItems.Add("")
                            .SubItems.Add("")
                            .SubItems.Add("")
                            .SubItems.Add("")
                            .SubItems.Add(strLine)
                        End With
                    End While

                Next
            End With
        End If

        ' Output to sheet
        If ((mLogWhere And Media.Sheet) <> 0 And Not mExcelSheet Is Nothing) Then
            ' When the current row already holds text and this entry has no references (Nothing or
            ' both empty), the sheet moves to the next row so unreferenced messages do not join a
            ' referenced row.
            If Not bStartNewRow Then
                If oEntry.sRef1 Is Nothing Or oEntry.sRef2 Is Nothing Then
                    bStartNewRow = True
                    mlCurRow += 1
                ElseIf oEntry.sRef1.Length = 0 And oEntry.sRef2.Length = 0 Then
                    bStartNewRow = True
                    mlCurRow += 1
                End If
            End If

            If mExcelColDateTime > 0 And (mLogFields And Fields.DateTime) <> 0 Then
                ' The cell is set to text format before the value goes in, so the date text is not
                ' turned into a number.
                mExcelSheet.Cells(mlCurRow, mExcelColDateTime).NumberFormat = "@"
                mExcelSheet.Cells(mlCurRow, mExcelColDateTime) = sDate
            End If
            If mExcelColSeverity > 0 And (mLogFields And Fields.Severity) <> 0 Then
                ' In multi-column mode the row keeps the most severe level. Example: the cell
                ' reads "Warning" (64) and a new ES_Error (32) arrives; 64 > 32, so it becomes
                ' "Error", while a later ES_Informational (128) leaves "Error" in place.
                If bMultiColumns Then
                    Dim oCell1 As Object
                    oCell1 = mExcelSheet.Cells(mlCurRow, mExcelColSeverity)
                    ' only escalate severity level ...
                    Dim sSeverity As String = oCell1.Text
                    If sSeverity.Length = 0 Then
                        mExcelSheet.Cells(mlCurRow, mExcelColSeverity) = oEntry.sSeverity
                    Else
                        If ErrorLevelNumber(sSeverity) > oEntry.eState Then
                            mExcelSheet.Cells(mlCurRow, mExcelColSeverity) = oEntry.sSeverity
                        End If
                    End If
                Else
                    mExcelSheet.Cells(mlCurRow, mExcelColSeverity) = oEntry.sSeverity
                End If
                ' Values from ES_Tracking (8) to ES_Error (32), which covers Tracking, Fatal and
                ' Error, get a light red cell fill.
                If oEntry.eState <= ErrorStates.ES_Error And oEntry.eState >= ErrorStates.ES_Tracking Then
                    Dim oCell As Object
                    oCell = mExcelSheet.cells(mlCurRow, mExcelColSeverity)
                    oCell.interior.color = RGB(255, 160, 160)
                End If
                If Not bMultiColumns Then mExcelSheet.cells(mlCurRow, mExcelColSeverity) = oEntry.sSeverity
            End If
            If mExcelColDebug > 0 And (mLogFields And Fields.Debug) <> 0 Then
                mExcelSheet.Cells(mlCurRow, mExcelColDebug) = oEntry.sDebug
            End If
            If mExcelColReference1 > 0 And (mLogFields And Fields.Reference1) <> 0 Then
                mExcelSheet.Cells(mlCurRow, mExcelColReference1) = oEntry.sRef1
            End If
            If mExcelColReference2 > 0 And (mLogFields And Fields.Reference2) <> 0 Then
                mExcelSheet.Cells(mlCurRow, mExcelColReference2).NumberFormat = "@"
                mExcelSheet.Cells(mlCurRow, mExcelColReference2) = oEntry.sRef2
            End If
            If mExcelColText > 0 Then
                Dim lColOffset As Integer
                Dim oCell As Object
                Dim strCell As String
                ' A new row gets its text in the text column and, in multi-column mode, is marked
                ' as started. Otherwise the text goes into the first empty cell to the right; with
                ' the text column at 6 and cells 6 and 7 filled, it lands in column 8. The scan
                ' stops past column 100.
                If bStartNewRow Then
                    ' set to text format (important: Before entering data)
                    mExcelSheet.Cells(mlCurRow, mExcelColText).NumberFormat = "@"
                    ' put text in cell ...
                    mExcelSheet.Cells(mlCurRow, mExcelColText) = oEntry.sText
                    If bMultiColumns Then bStartNewRow = False
                Else
                    ' put message in the first free cell
                    lColOffset = mExcelColText
                    oCell = mExcelSheet.Cells(mlCurRow, lColOffset)
                    strCell = oCell.text
                    While strCell.Length > 0
                        lColOffset += 1
                        If lColOffset > 100 Then Exit While
                        oCell = mExcelSheet.Cells(mlCurRow, lColOffset)
                        strCell = oCell.text
                        Application.DoEvents()
                    End While
                    oCell = mExcelSheet.Cells(mlCurRow, lColOffset)
                    ' set to text format (important: Before entering data)
                    oCell.NumberFormat = "@"
                    mExcelSheet.Cells(mlCurRow, lColOffset) = oEntry.sText
                End If
            End If
            bLogged = True
            ' In single-column mode each entry moves to the next row and bStartNewRow stays True.
            If Not bMultiColumns Then mlCurRow += 1
        End If

        ' With the default fields a line reads date, severity, the debug text, ": ", reference 1,
        ' tab, reference 2, tab, then the message; a message without a debug mode shows two spaces
        ' before the colon.
        If (mLogWhere And Media.File) <> 0 Then
            ' Write out file
            Dim strLine As Text.StringBuilder = New Text.StringBuilder

            If (mLogFields And Fields.DateTime) <> 0 Then
                strLine.Append(sDate)
                strLine.Append(" ")
            End If
            If (mLogFields And Fields.Severity) <> 0 Then
                strLine.Append(oEntry.sSeverity)
                strLine.Append(" ")
            End If
            If (mLogFields And Fields.Debug) <> 0 Then
                strLine.Append(oEntry.sDebug)
            End If
            If strLine.Length > 0 Then
                strLine.Append(": ")
            End If

            If (mLogFields And Fields.Reference1) <> 0 Then
                strLine.Append(oEntry.sRef1)
                strLine.Append(vbTab)
            End If

            If (mLogFields And Fields.Reference2) <> 0 Then
                strLine.Append(oEntry.sRef2)
                strLine.Append(vbTab)
            End If

            strLine.Append(oEntry.sText)
            strLine.Append(vbNewLine)
            ' Appends each entry on its own call, so the file is opened and closed per message;
            ' the LogPath setter truncated it beforehand.
            My.Computer.FileSystem.WriteAllText(mLogPath, strLine.ToString, True)

            bLogged = True
        End If

        ' Each entry becomes an element named after its severity text, e.g. Warning with date,
        ' debug, ref1 and ref2 attributes. The references and text are escaped; the date and debug
        ' text are not.
        If (mLogWhere And Media.XMLFile) <> 0 Then
            ' Write out file
            Dim strLine As Text.StringBuilder = New Text.StringBuilder("<")
            strLine.Append(oEntry.sSeverity)
            strLine.Append(" ")

            If (mLogFields And Fields.DateTime) <> 0 Then
                strLine.Append("date=" & Chr(34))
                strLine.Append(sDate)
                strLine.Append(Chr(34) & " ")
            End If
            If (mLogFields And Fields.Debug) <> 0 Then
                strLine.Append("debug=" & Chr(34))
                strLine.Append(oEntry.sDebug)
                strLine.Append(Chr(34) & " ")
            End If

            If (mLogFields And Fields.Reference1) <> 0 Then
                strLine.Append("ref1=" & Chr(34))
                strLine.Append(formatXMLText(oEntry.sRef1))
                strLine.Append(Chr(34) & " ")
            End If

            If (mLogFields And Fields.Reference2) <> 0 Then
                strLine.Append("ref2=" & Chr(34))
                strLine.Append(formatXMLText(oEntry.sRef2))
                strLine.Append(Chr(34) & " ")
            End If

            strLine.AppendLine(">")

            strLine.AppendLine(formatXMLText(oEntry.sText))
            strLine.Append("</")
            strLine.Append(oEntry.sSeverity)
            strLine.AppendLine(">")
            My.Computer.FileSystem.WriteAllText(mXmlLogPath, strLine.ToString, True)

            bLogged = True
        End If

        ' An entry that reached only the list, status bar or message box marks the log as not
        ' saved.
        If Not bLogged Then mbLogSaved = False
    End Sub

    ''' <summary>
    ''' Returns the chosen path, or an empty string when the dialog is cancelled; the starting
    ''' folder is the current directory.
    ''' </summary>
    Private Function selectFileForWrite() As String
        With SaveFileDialog1
            selectFileForWrite = ""

            .OverwritePrompt = True
            .CheckPathExists = True
            .Filter = "Log Files|*.log|All Files|*.*"

            .InitialDirectory = "."

            .Title = "Select Path for Error Messages"
            .FileName = "Errors.log"
            .DefaultExt = "log"

            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                selectFileForWrite = .FileName
            End If
        End With

    End Function

    ''' <summary>
    ''' Unless mbCanClose is set the close is cancelled and the form only hides. On a real close the
    ''' XML closing tags are appended, with any error printed to the debug output.
    ''' </summary>
    Private Sub FrmLog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        e.Cancel = Not mbCanClose
        If Not mbCanClose Then
            Me.Hide()
        Else
            Try
                If mXmlLogPath.Length > 0 Then
                    ' Closing tags
                    Dim xmlLogBody As Text.StringBuilder = New Text.StringBuilder
                    xmlLogBody.AppendLine("</ENTRIES>")
                    xmlLogBody.AppendLine("</LOGFILE>")

                    My.Computer.FileSystem.WriteAllText(mXmlLogPath, xmlLogBody.ToString, True)
                End If
            Catch ex As Exception
                Debug.Print(ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Builds a tab-separated copy of the selected row for the text box, skipping blank columns.
    ''' </summary>
    Private Sub lstLog_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstLog.SelectedIndexChanged
        Try
            If lstLog.SelectedItems.Count > 0 Then
                ' Line
                Dim s As Text.StringBuilder = New Text.StringBuilder(lstLog.SelectedItems(0).Text)

                For Each o As ListViewItem.ListViewSubItem In lstLog.SelectedItems(0).SubItems
                    If o.Text.Trim.Length > 0 Then
                        s.Append(vbTab)
                        s.Append(o.Text)
                    End If
                Next
                txtActualLine.Text = s.ToString
            End If
        Catch ex As Exception
            Debug.Print(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A click on the date column while the DateTime field is on sorts by Entry time (code -1)
    ''' instead of by text. A second click on the same column flips the direction; a different
    ''' column gets a new comparer in ascending order, and assigning ListViewItemSorter sorts the
    ''' list.
    ''' </summary>
    Private Sub ColumnClick(o As Object, e As ColumnClickEventArgs) Handles lstLog.ColumnClick
        Dim iCol As Integer = e.Column
        If iCol = 0 AndAlso (mLogFields And Fields.DateTime) <> 0 Then
            iCol = -1
        End If
        ' Toggle Sort if called for same column - based on MSDN example ...
        If lstLog.ListViewItemSorter IsNot Nothing Then
            Dim o2 As ListViewItemComparer = CType(lstLog.ListViewItemSorter, ListViewItemComparer)
            If iCol = lastSortedColumn Then
                o2.ascending = Not o2.ascending
                lstLog.Sort()
                Return
            End If
        End If
        ' no sort, set using current column ...
        lastSortedColumn = iCol
        lstLog.ListViewItemSorter = New ListViewItemComparer(iCol)
    End Sub

    ''' <summary>
    ''' Column -1 compares by Entry time; any other number compares the text of that column with
    ''' String.Compare.
    ''' </summary>
    Public Class ListViewItemComparer
        Implements IComparer
        Public col As Integer
        Public ascending As Boolean = True
        Public Sub New()
            col = 0
        End Sub
        Public Sub New(ByVal column As Integer)
            col = column
        End Sub
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim r As Integer
            If col = -1 Then
                Dim e1 As Entry = CType(CType(x, ListViewItem).Tag, Entry)
                Dim e2 As Entry = CType(CType(y, ListViewItem).Tag, Entry)
                ' CInt(True) is -1 in Visual Basic, so an earlier entry gives -1 and a later or
                ' equal one gives 1. Equal times never compare as 0. A continuation row has no
                ' Entry and counts as the earliest time, as its empty date text does.
                r = CInt(DateTime.Compare(If(e1 Is Nothing, DateTime.MinValue, e1.oTime), If(e2 Is Nothing, DateTime.MinValue, e2.oTime)) < 0)
                If r = 0 Then
                    ' using either lower 0 or higher 1 seems to confuse the Windows sort ...
                    r = 1
                End If
            Else
                ' Dates sort correctly as text because of the DateAsString layout. An item that is
                ' being added has no columns yet while the sorter places it; its text counts as empty.
                r = [String].Compare(If(CType(x, ListViewItem).SubItems.Count > col, CType(x, ListViewItem).SubItems(col).Text, ""), If(CType(y, ListViewItem).SubItems.Count > col, CType(y, ListViewItem).SubItems(col).Text, ""))
            End If
            ' Negating the result turns the sort into descending order for both time and text.
            If Not ascending Then
                r = -r
            End If
            Return r
        End Function
    End Class

    ''' <summary>
    ''' Only hides the form; the entries stay in the list.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' A failed save is reported at ES_Error through Output, so it goes to the remaining targets.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim strFile As String = selectFileForWrite()

        If strFile.Length > 0 Then
            If Not SaveToFile(strFile) Then
                Output("Cannot write to file: " & strFile, ErrorStates.ES_Error)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Starts at -1, the same code the time sort uses; the toggle in ColumnClick is reached only
    ''' after a sorter has been set.
    ''' </summary>
    Private lastSortedColumn As Integer = -1

End Class
