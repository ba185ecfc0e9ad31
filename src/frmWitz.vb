Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Client
Imports Ingr.SP3D.Common.Client.Services
Imports Ingr.SP3D.Route.Middle
Imports System.IO
Imports System.Collections.ObjectModel

''' <summary>
''' The form keeps no model state of its own beyond the two tree views; every result and error also
''' goes to gFrmLog, with Reference(1) naming the support or file being worked on.
''' </summary>
Public Class frmWitz
    Public Event StopMe()
    ''' <summary>
    ''' Raised with (Nothing, True) from the export tab to add a support, and with (import node,
    ''' False) to attach a support to a file node; the form hides itself right after raising it so
    ''' the user can pick in the graphic view, and AddSupport and AddSupportToNode are the public
    ''' members matching these two cases.
    ''' </summary>
    Public Event SelectDesignedSupport(ByVal oNode As System.Windows.Forms.TreeNode, ByVal bExport As Boolean)
    Public Event TransformToScreen(ByVal oPos As Ingr.SP3D.Common.Middle.Position, ByRef oPosOut As Ingr.SP3D.Common.Middle.Position)

    Public oView As GraphicView

    ''' <summary>
    ''' Created on first use by SelectSystem or btnCreateSupports_Click and then kept, so the dialog
    ''' and the "SupportSystem" parameter registered for it exist only once per form.
    ''' </summary>
    Private frmSelSystem As SelectSystem = Nothing

    ''' <summary>
    ''' At most one hiliter is alive at a time; doHilight replaces it, and ClearHiliter and closing
    ''' the form empty it.
    ''' </summary>
    Private myHiliter As GraphicViewHiliter = Nothing

    ''' <summary>
    ''' Built in frmWitz_Load rather than by the designer, so it stays Nothing until Load has run;
    ''' every handler reports through it afterwards.
    ''' </summary>
    Private ToolStripStatusLabel1 As ToolStripStatusLabelEllipse

    Private Sub frmWitz_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Empties the highlight so no object stays hilited in the graphic view after the form is
        ' gone.
        ClearHiliter()
    End Sub

    ''' <summary>
    ''' Can be called any number of times; the hilited list is emptied before the reference is
    ''' dropped, which is what removes the highlight from the view.
    ''' </summary>
    Public Sub ClearHiliter()
        If Not myHiliter Is Nothing Then
            myHiliter.HilitedObjects.Clear()
            myHiliter = Nothing
        End If
    End Sub

    Private Sub frmWitz_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' The label is only created further down, so a label that already exists means setup
            ' has run; returning early avoids registering the parameters twice and filling the
            ' lists again.
            If ToolStripStatusLabel1 IsNot Nothing Then
                Exit Sub
            End If
            ' Reference1 and Reference2 become log columns; the handlers below put the support or
            ' file name into Reference(1) and clear it when they finish.
            gFrmLog.LogFields = FrmLog.Fields.DateTime Or FrmLog.Fields.Severity Or FrmLog.Fields.Reference1 Or FrmLog.Fields.Reference2
            Me.Text = My.Application.Info.ProductName & " " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build & "." & My.Application.Info.Version.MinorRevision

            gFrmLog.ReferenceText(1) = "Support/File"
            gFrmLog.ReferenceText(2) = "Part"

            ' The log gets the same label as its Statusbar, so messages from gFrmLog and from this
            ' form share one status line.
            ToolStripStatusLabel1 = New ToolStripStatusLabelEllipse(Me, StatusStrip1, "ToolStripStatusLabel1")
            gFrmLog.Statusbar = ToolStripStatusLabel1

            ' Each call binds a control property or a form member to a named entry in gParameters.
            ' They run before the code below, which reads TabControl1.SelectedTab and the
            ' StartExportSystem and StartImportDirectory parameters.
            gParameters.AddProperty("Text", txtExportDir, "Directory for exported fin files", "EportDir", Nothing, "DIRECTORY|Export Directory")
            gParameters.AddProperty("SelectedIndex", TabControl1, "The tab page initially selected", "ActualTab")
            gParameters.AddParameter("FileNameCreation", Me, "Determines, how to create the export filenames", "FileNameCreation")
            gParameters.AddProperty("Checked", ChkRemoveOld, "If true, remove Obdazo support components adding new components", "RemoveOldComponents")
            ' The trailing 20 goes with the CommitIntervall entry; btnImport_Click only commits
            ' between files when the value is above 0, so 0 or a negative value means one commit
            ' at the end.
            gParameters.AddProperty("CommitIntervall", Me, "A commit will be executed after CommitIntervall new parts created. If <0, only one commit after all parts.", "CommitIntervall", Nothing, "", 20)
            gParameters.AddProperty("TestTabVisible", Me, "If true, an additional Tab is presented for testing purposes")

            ' Design supports that are already selected take precedence: when at least one is
            ' found, StartExportSystem is not walked. Selected objects of other types are ignored.
            Dim bAddFromList As Boolean = False
            If ClientServiceProvider.SelectSet.SelectedObjects.Count > 0 Then
                For Each oBo As BusinessObject In ClientServiceProvider.SelectSet.SelectedObjects
                    If TypeOf oBo Is Ingr.SP3D.Support.Middle.DesignSupport Then
                        Me.AddSupport(oBo)
                        bAddFromList = True
                    End If
                Next

            End If
            ' Which list is filled at start depends on the tab that is showing; the import tab
            ' gets every *.stk file found anywhere below StartImportDirectory.
            If TabControl1.SelectedTab Is Export Then
                If Not bAddFromList And Not gParameters.StartExportSystem Is Nothing Then
                    Me.findSupportsRecursive(gParameters.StartExportSystem)
                End If
            ElseIf TabControl1.SelectedTab Is Import Then
                If gParameters.StartImportDirectory.Length > 0 Then
                    Dim oDir As New DirectoryInfo(gParameters.StartImportDirectory)
                    Dim oFiles() As FileInfo = oDir.GetFiles("*.stk", SearchOption.AllDirectories)
                    ' Reset to -1 before each batch of files, as btnAddDir_Click and
                    ' btnImport_Click also do.
                    FinFile.TestIndex = -1
                    For Each oFile In oFiles
                        AddToList(oFile.FullName)
                        ' DoEvents lets a click on an exit button run, and that click sets
                        ' InterruptRequested, which is tested on the next line.
                        Application.DoEvents()
                        If InterruptRequested = MyInterrupts.InterruptRequested Then Exit For
                    Next
                End If
            End If
        Catch ex As Exception
            ' Errors are logged and the form opens anyway, with whatever setup had finished.
            gFrmLog.ExceptionHandler(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Starts True, so the setter only adds or removes TabTest when the value really changes, and
    ''' the page is never added twice.
    ''' </summary>
    Private mTestTabVisible As Boolean = True
    Public Property TestTabVisible As Boolean
        Get
            Return mTestTabVisible
        End Get
        Set(value As Boolean)
            If mTestTabVisible = value Then
                Exit Property
            End If
            mTestTabVisible = value
            If mTestTabVisible = True Then
                TabControl1.TabPages.Add(TabTest)
            Else
                TabControl1.TabPages.Remove(TabTest)
            End If
        End Set
    End Property

    Public Enum FileNameCreationMode
        UseObid
        UseName
    End Enum
    ''' <summary>
    ''' Both CreateFinFileName and WriteFinFile switch on this field; any value outside the enum
    ''' falls back to the object id.
    ''' </summary>
    Public FileNameCreation As FileNameCreationMode = FileNameCreationMode.UseObid
    ''' <summary>
    ''' The value lives in NrUDCommit, so it is limited to that control's Minimum and Maximum;
    ''' setting it outside that range throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Property CommitIntervall As Integer
        Get
            Return NrUDCommit.Value
        End Get
        Set(value As Integer)
            NrUDCommit.Value = value
        End Set
    End Property


#Region "Export"
    Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles btnExport.Click
        Try
            ' Buttons stay locked while supports are written, and btnExportExit is passed
            ' separately. A click on it while its caption is not Exit becomes an interrupt
            ' request, and the Finally unlocks everything even on the early exits below.
            EnableButtons(False, btnExportExit, Me)
            If txtExportDir.Text.Length = 0 Then
                ToolStripStatusLabel1.Text = "Select a directory first!"
                Exit Sub
            End If
            ' The directory gets a trailing separator, written back into the text box.
            If Not txtExportDir.Text.EndsWith("\") Then txtExportDir.Text &= "\"
            If Not Directory.Exists(txtExportDir.Text) Then
                ToolStripStatusLabel1.Text = "Directory does not exist: " & txtExportDir.Text
                Exit Sub
            End If

            Dim iOK As Integer = 0
            Dim iError As Integer = 0
            ' Only top-level nodes are supports; their children are result or error lines added by
            ' WriteFinFile.
            For Each oNode As TreeNode In trvExport.Nodes
                If oNode.Checked Then
                    WriteFinFile(oNode, txtExportDir.Text, iOK, iError)
                    Application.DoEvents()
                    ' An interrupt leaves the files already written in place and skips the summary
                    ' below.
                    If InterruptRequested = MyInterrupts.InterruptRequested Then Exit Sub
                End If
            Next
            ' Errors take precedence in the summary: 3 written and 1 failed shows "1 Supports in
            ' error".
            If iError > 0 Then
                ToolStripStatusLabel1.Text = iError & " Supports in error"
            ElseIf iOK > 0 Then
                ToolStripStatusLabel1.Text = iOK & " supports written."
            Else
                ToolStripStatusLabel1.Text = "no support written."
            End If
        Catch ex As Exception
            ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
        Finally
            EnableButtons(True, btnExportExit, Me)
        End Try
    End Sub

    ''' <summary>
    ''' Must build the same name as WriteFinFile, otherwise "View File" looks for a file that was
    ''' never written. Path.Combine adds the separator that a folder from the dialog lacks.
    ''' Example in UseName mode: sDir "C:\out" or "C:\out\" and a support shown as "S-1" give
    ''' "C:\out\S-1.fin".
    ''' </summary>
    Private Function CreateFinFileName(oNode As TreeNode, sDir As String) As String
        ' The Tag must be the support itself, which holds for top-level nodes only;
        ' trvExport_NodeMouseClick moves to the parent node before calling this.
        Dim oBo As BusinessObject = oNode.Tag
        Dim sFile As String = Nothing
        Select Case FileNameCreation
            Case FileNameCreationMode.UseObid
                sFile = ObidString(oBo)
            Case FileNameCreationMode.UseName
                sFile = oBo.ToString
            Case Else
                sFile = ObidString(oBo)
        End Select
        Dim sFName As String = Path.Combine(sDir, sFile & ".fin")

        Return sFName
    End Function
    ''' <summary>
    ''' The counters are ByRef so a caller can add up results over many calls; each call adds
    ''' exactly 1 to one of them.
    ''' </summary>
    Private Sub WriteFinFile(oNode As TreeNode, sDir As String, ByRef iOK As Integer, ByRef iError As Integer)
        Try
            Dim oBo As BusinessObject = oNode.Tag
            ' Log entries written during the export carry the support name; the Finally clears it
            ' again.
            gFrmLog.Reference(1) = oBo.ToString
            Dim sFile As String = Nothing
            Select Case FileNameCreation
                Case FileNameCreationMode.UseObid
                    sFile = ObidString(oBo)
                Case FileNameCreationMode.UseName
                    sFile = oBo.ToString
                Case Else
                    sFile = ObidString(oBo)
            End Select
            Dim sFName As String = Path.Combine(sDir, sFile & ".fin")
            ' Old result lines from an earlier run are removed, so the node shows only the latest
            ' outcome.
            oNode.Nodes.Clear()
            Dim sError As String = ""
            ' Only constructing FinFileExport is needed; the object is not used afterwards, and
            ' success or failure is read from sError alone.
            Dim oFin As New FinFileExport(oBo, sFName, oNode, sError)
            If sError.Length > 0 Then
                oNode.Nodes.Add(sError).ForeColor = Color.Red
                iError += 1
            Else
                oNode.Nodes.Add("File: " & sFName)
                ' A written support is unchecked so the next Export skips it, while failed ones
                ' stay checked for another try.
                oNode.Checked = False
                iOK += 1
            End If

        Catch ex As Exception
            ' The exception text becomes a child line, so the failure shows at the node as well as
            ' in the log.
            oNode.Nodes.Add(gFrmLog.ExceptionHandler(ex))
            iError += 1
        Finally
            gFrmLog.Reference(1) = ""
        End Try
    End Sub

    Private Sub btnRemoveSup_Click(sender As Object, e As EventArgs) Handles btnRemoveSup.Click
        Try
            ' Checked nodes are collected first and removed afterwards, because removing them
            ' while For Each runs over trvExport.Nodes would change the collection being
            ' enumerated.
            Dim oCol As New Collection
            For Each oNode As TreeNode In trvExport.Nodes
                If oNode.Checked Then
                    oCol.Add(oNode)
                End If
            Next
            If oCol.Count = 0 Then
                ToolStripStatusLabel1.Text = "No Node checked."
            Else
                ToolStripStatusLabel1.Text = oCol.Count & " Files removed."
            End If
            For Each oNode As TreeNode In oCol
                oNode.Remove()
            Next
        Catch ex As Exception
            ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
        End Try

    End Sub

    ''' <summary>
    ''' A right click selects a system, adding its supports through SelectSystem, and also stores it
    ''' as StartExportSystem, which Load walks when nothing is preselected. A Cancel returns Nothing
    ''' and so clears the stored system.
    ''' </summary>
    Private Sub btnAddSystem_MouseUp(sender As Object, e As MouseEventArgs) Handles btnAddSystem.MouseUp
        Try
            EnableButtons(False, btnExportExit, Me)
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim oBo As BusinessObject = Me.SelectSystem

                gParameters.StartExportSystem = oBo
            End If
            ToolStripStatusLabel1.Text = "Finished."
        Catch ex As Exception
            ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
        Finally
            EnableButtons(True, btnExportExit, Me)
        End Try
    End Sub

    ''' <summary>
    ''' A left click only adds the supports of the chosen system; StartExportSystem is left
    ''' unchanged.
    ''' </summary>
    Private Sub btnAddSystem_Click(sender As Object, e As EventArgs) Handles btnAddSystem.Click
        Try
            EnableButtons(False, btnExportExit, Me)
            Call Me.SelectSystem()
            ToolStripStatusLabel1.Text = ""
        Catch ex As Exception
            ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
        Finally
            EnableButtons(True, btnExportExit, Me)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the chosen system, or Nothing after Cancel, after an empty choice, or after an
    ''' error. The supports below it are already in trvExport when it returns.
    ''' </summary>
    Private Function SelectSystem() As BusinessObject
        Dim oBo As BusinessObject = Nothing
        Try
            EnableButtons(False, btnExportExit, Me)
            If frmSelSystem Is Nothing Then
                frmSelSystem = New SelectSystem
                gParameters.AddProperty("PathToSystem", frmSelSystem, "The system, where to check for DesignSupports", "SupportSystem")
            End If
            Dim oRes As DialogResult = frmSelSystem.ShowDialog

            If oRes = Windows.Forms.DialogResult.OK Then
                oBo = frmSelSystem.SystemObject
                If Not oBo Is Nothing Then
                    Me.findSupportsRecursive(oBo)
                End If
            End If
            ToolStripStatusLabel1.Text = ""
        Catch ex As Exception
            ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
        Finally
            EnableButtons(True, btnExportExit, Me)
        End Try
        Return oBo
    End Function

    ''' <summary>
    ''' Duplicates are found by comparing each top-level Tag with Is, so only the very same object
    ''' instance counts as already listed. New nodes start checked, ready for export.
    ''' </summary>
    Public Sub AddSupport(ByVal oBo As BusinessObject)
        Try
            For Each oNode As TreeNode In trvExport.Nodes
                If oNode.Tag Is oBo Then
                    Exit Sub
                End If
            Next
            Dim oNodeNew As New TreeNode(oBo.ToString)
            oNodeNew.Tag = oBo
            oNodeNew.Checked = True
            trvExport.Nodes.Add(oNodeNew)
        Catch ex As Exception
            ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Walks depth first: a design support is added and not descended into, a system recurses into
    ''' its children sorted by their display text, and any other object is skipped. A set
    ''' InterruptRequested makes each further call return at once, so the whole walk winds down
    ''' quickly.
    ''' </summary>
    Private Sub findSupportsRecursive(ByVal oParent As BusinessObject)
        Try
            System.Diagnostics.Debug.Print(oParent.ToString)
            Application.DoEvents()
            If InterruptRequested = MyInterrupts.InterruptRequested Then Exit Sub
            If TypeOf oParent Is Ingr.SP3D.Support.Middle.DesignSupport Then
                AddSupport(oParent)
            ElseIf TypeOf oParent Is Ingr.SP3D.Common.Middle.ISystem Then
                Dim oSys As Ingr.SP3D.Common.Middle.ISystem = oParent
                Dim oChildren As ReadOnlyCollection(Of ISystemChild) = oSys.SystemChildren
                ' Sorting by ToString makes the export list come out alphabetical within each
                ' system level.
                Dim oChildrenSorted = oChildren.OrderBy(Function(oPv) oPv.ToString)

                For Each oChild As BusinessObject In oChildrenSorted
                    findSupportsRecursive(oChild)
                Next
            End If
        Catch ex As Exception
            ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
        End Try

    End Sub

    Private Sub btnSupCheckAll_Click(sender As Object, e As EventArgs) Handles btnSupCheckAll.Click
        Try
            For Each oNode As TreeNode In trvExport.Nodes
                oNode.Checked = True
            Next
        Catch ex As Exception
            ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
        End Try
    End Sub

    Private Sub btnSupUncheck_Click(sender As Object, e As EventArgs) Handles btnSupUncheck.Click
        Try
            For Each oNode As TreeNode In trvExport.Nodes
                oNode.Checked = False
            Next
        Catch ex As Exception
            ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The chosen path is stored as given, without a trailing separator; btnExport_Click adds one
    ''' and CreateFinFileName uses Path.Combine, so both forms work.
    ''' </summary>
    Private Sub btnSelExpDir_Click(sender As Object, e As EventArgs) Handles btnSelExpDir.Click
        Dim oDlg As New FolderBrowserDialog
        With oDlg
            .RootFolder = Environment.SpecialFolder.Desktop
            .SelectedPath = gParameters.LastDirectory
            .Description = "Select Directory to place FIN files"
            Dim oRes As DialogResult = .ShowDialog
            If oRes = Windows.Forms.DialogResult.OK Then
                txtExportDir.Text = .SelectedPath
            End If
        End With
    End Sub

    ''' <summary>
    ''' The support itself arrives later through whoever handles SelectDesignedSupport; this handler
    ''' only asks for it and hides the form.
    ''' </summary>
    Private Sub btnAddSup_Click(sender As Object, e As EventArgs) Handles btnAddSup.Click
        Try
            ToolStripStatusLabel1.Text = "Select Designed Support"
            RaiseEvent SelectDesignedSupport(Nothing, True)
            Me.Hide()
        Catch ex As Exception
            ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
        End Try

    End Sub

    ''' <summary>
    ''' A right click on a result line acts on its parent, so the menu always refers to a support
    ''' node.
    ''' </summary>
    Private Sub trvExport_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles trvExport.NodeMouseClick
        Try

            If e.Button <> Windows.Forms.MouseButtons.Right Then Exit Sub
            Dim oNode As TreeNode = e.Node
            If oNode Is Nothing Then Exit Sub
            If Not oNode.Parent Is Nothing Then
                oNode = oNode.Parent
            End If
            Dim oBo As BusinessObject = oNode.Tag

            Dim oMenu As New ContextMenuStrip
            Dim oItem As ToolStripItem

            ' The first item shows the support name in inverted colours; choosing it hilites the
            ' support.
            oItem = oMenu.Items.Add(oBo.ToString)
            oItem.BackColor = Color.Black
            oItem.ForeColor = Color.White
            oItem.Tag = "hilite"
            AddHandler oItem.Click, AddressOf menuChoiceExport

            oItem = oMenu.Items.Add("Zoom to Support")
            oItem.Tag = "support"
            AddHandler oItem.Click, AddressOf menuChoiceExport

            oItem = oMenu.Items.Add("Write Fin File")
            oItem.Tag = "write"
            AddHandler oItem.Click, AddressOf menuChoiceExport
            oItem = oMenu.Items.Add("Remove")
            oItem.Tag = "remove"
            AddHandler oItem.Click, AddressOf menuChoiceExport

            ' "View File" is offered only when a file exists under the name the current directory
            ' and FileNameCreation give; after either changes, a file written earlier is not
            ' offered.
            Dim sFinFile As String = CreateFinFileName(oNode, txtExportDir.Text)
            If File.Exists(sFinFile) Then
                oItem = oMenu.Items.Add("View File " & sFinFile)
                oItem.Tag = "viewfile"
                AddHandler oItem.Click, AddressOf menuChoiceExport
            End If
            ' Menu items carry only a string Tag, so the node is passed to menuChoiceExport
            ' through this field.
            mActiveNode = oNode
            oMenu.Show(sender, e.Location)

        Catch ex As Exception
            ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Shared by both tree menus: set just before a menu is shown and cleared in the Finally of the
    ''' menu handler, so a stale node is never acted on.
    ''' </summary>
    Private mActiveNode As TreeNode = Nothing

    ''' <summary>
    ''' Dispatches on the string Tag of the clicked item. The outer Finally unlocks the buttons and
    ''' clears mActiveNode even when the inner Catch has already handled an error.
    ''' </summary>
    Private Sub menuChoiceExport(sender As Object, e As EventArgs)
        Try
            Try
                If mActiveNode Is Nothing Then
                    Exit Sub
                End If
                EnableButtons(False, btnExportExit, Me)
                Dim oNode As TreeNode = mActiveNode
                Dim oItm As ToolStripMenuItem = sender
                Dim oTag = oItm.Tag
                Select Case oTag
                    Case "hilite"
                        doHilight(oNode.Tag)
                    Case "support"
                        ZoomToObject(oNode.Tag)
                        ' Zooms first, then makes this support the only selected object in the
                        ' model.
                        ClientServiceProvider.SelectSet.SelectedObjects.Clear()
                        ClientServiceProvider.SelectSet.SelectedObjects.Add(oNode.Tag)
                    Case "write"
                        Dim iOK As Integer = 0
                        Dim iError As Integer = 0
                        ' The same counting as the batch export, starting from 0, so exactly one
                        ' of the two counters ends at 1.
                        WriteFinFile(oNode, txtExportDir.Text, iOK, iError)
                        If iError > 0 Then
                            ToolStripStatusLabel1.Text = "Error, see logfile"
                        ElseIf iOK > 0 Then
                            ToolStripStatusLabel1.Text = "File written."
                        Else
                            ToolStripStatusLabel1.Text = "No file written."
                        End If
                    Case "remove"
                        oNode.Remove()
                    Case "viewfile"
                        ' The path is quoted so a directory with spaces still reaches the editor
                        ' as a single argument.
                        Shell(gParameters.Editor & " """ & CreateFinFileName(oNode, txtExportDir.Text) & """", AppWinStyle.NormalFocus)
                    Case Else
                        Debug.Print("Whats happened!")
                End Select
                ' Only a leftover "Running.." text is replaced; any message set by the chosen
                ' action stays on the status line.
                If ToolStripStatusLabel1.Text = "Running.." Then ToolStripStatusLabel1.Text = "Finished."
            Catch ex As Exception
                ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
            End Try
        Finally
            EnableButtons(True, btnExportExit, Me)
            mActiveNode = Nothing
            gFrmLog.Reference(1) = ""
        End Try
    End Sub

#End Region

#Region "Import"
    ''' <summary>
    ''' With several files selected, LastDirectory ends up as the folder of the last one added.
    ''' </summary>
    Private Sub btnAddFile_Click(sender As Object, e As EventArgs) Handles btnAddFile.Click
        Try
            EnableButtons(False, btnExitImport, Me)
            Dim oDlg As New OpenFileDialog
            With oDlg
                .Filter = "STK Files(*.STK)|*.STK|fin Files(*.fin)|*.fin|All Files(*.*)|*.*"
                .FilterIndex = 1
                .CheckFileExists = True
                .InitialDirectory = gParameters.LastDirectory
                .Title = "Select STK Files"
                .Multiselect = True
                Dim oRes As DialogResult = .ShowDialog
                If oRes = Windows.Forms.DialogResult.OK Then
                    For Each sFName As String In .FileNames
                        AddToList(sFName)
                        gParameters.LastDirectory = Path.GetDirectoryName(sFName)
                    Next
                End If

            End With

            ToolStripStatusLabel1.Text = "Finished."

        Catch ex As Exception
            ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
        Finally
            EnableButtons(True, btnExitImport, Me)
        End Try

    End Sub

    ''' <summary>
    ''' Skips a file whose FullFileName is already listed, so adding the same path twice from the
    ''' dialog, a folder or a drop has no effect.
    ''' </summary>
    Private Sub AddToList(ByVal fName)
        Try
            For Each oNode As TreeNode In trvFINFiles.Nodes
                Dim oFin As FinFile = oNode.Tag
                If oFin IsNot Nothing Then
                    If oFin.FullFileName = fName Then
                        'File already in list: Skip
                        Exit Sub
                    End If
                End If
            Next

            gFrmLog.Reference(1) = Path.GetFileName(fName)
            gFrmLog.Output("Reading file: " & gFrmLog.Reference(1), FrmLog.ErrorStates.ES_Statusbar)
            Dim oNewNode = trvFINFiles.Nodes.Add(fName)
            ' The FinFile constructor reads the file and looks up its support; the outcome is read
            ' back from Support and Msg.
            Dim oNewFin = New FinFile(oNewNode, fName)  ' Pick Support
            oNewNode.tag = oNewFin
            Dim oBo As BusinessObject = oNewFin.Support
            ' Without a support the node is unchecked and gets the message as a child line. Its
            ' status becomes FileValid, the status for which the context menu offers choosing a
            ' support and which btnFileCheckAll_Click leaves unchecked.
            If oBo Is Nothing Then
                oNewFin.Status = FinFile.FINStatus.FileValid
                oNewNode.Checked = False
                oNewNode.Nodes.Add("Error: " & oNewFin.Msg)
            Else
                oNewNode.Checked = True
                oNewFin.Support = oBo
                oNewFin.Status = FinFile.FINStatus.SupportFound
            End If

        Catch ex As Exception
            ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
        Finally
            gFrmLog.Reference(1) = ""
            ' Empties the status output that "Reading file" set above.
            gFrmLog.Output("", FrmLog.ErrorStates.ES_Statusbar)
        End Try
    End Sub

    Private Sub btnRemoveFile_Click(sender As Object, e As EventArgs) Handles btnRemoveFile.Click
        Try
            ' As in btnRemoveSup_Click, nodes are collected before removal so the enumerated
            ' collection does not change during the loop.
            Dim oCol As New Collection
            For Each oNode As TreeNode In trvFINFiles.Nodes
                If oNode.Checked Then
                    oCol.Add(oNode)
                End If
            Next
            If oCol.Count = 0 Then
                ToolStripStatusLabel1.Text = "No Node checked."
            Else
                ToolStripStatusLabel1.Text = oCol.Count & " Files removed."
            End If
            For Each oNode As TreeNode In oCol
                oNode.Remove()
            Next

        Catch ex As Exception
            ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Only *.stk files are gathered, from the chosen folder and every folder below it; the
    ''' single-file dialog also allows .fin files.
    ''' </summary>
    Private Sub btnAddDir_Click(sender As Object, e As EventArgs) Handles btnAddDir.Click
        Try
            EnableButtons(False, btnExitImport, Me)
            ToolStripStatusLabel1.Text = "Wait.."
            FinFile.TestIndex = -1
            Dim oDlg As New FolderBrowserDialog
            With oDlg
                .RootFolder = Environment.SpecialFolder.Desktop
                .SelectedPath = gParameters.LastDirectory
                .Description = "Select Directory"
                Dim oRes As DialogResult = .ShowDialog
                If oRes = Windows.Forms.DialogResult.OK Then
                    Dim sDir As String = .SelectedPath
                    gParameters.LastDirectory = sDir
                    Dim oDir As New DirectoryInfo(sDir)
                    Dim oFiles() As FileInfo = oDir.GetFiles("*.stk", SearchOption.AllDirectories)
                    For Each oFile In oFiles
                        AddToList(oFile.FullName)
                        Application.DoEvents()
                        If InterruptRequested = MyInterrupts.InterruptRequested Then Exit For
                    Next
                End If

            End With

            ' "Wait.." is replaced only if nothing else, such as an exception message, has
            ' overwritten it.
            If ToolStripStatusLabel1.Text = "Wait.." Then ToolStripStatusLabel1.Text = "Finished."

        Catch ex As Exception
            ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
        Finally
            EnableButtons(True, btnExitImport, Me)
        End Try

    End Sub

    Private Sub btnFileCheckAll_Click(sender As Object, e As EventArgs) Handles btnFileCheckAll.Click
        Try
            For Each oNode As TreeNode In trvFINFiles.Nodes
                Dim oFin As FinFile = oNode.Tag
                ' A node is checked only when its status is none of the three listed, so a
                ' SupportFound file is checked while a ComponentsPlaced file is not, and placed
                ' files are not placed twice.
                If oFin.Status <> FinFile.FINStatus.FileNotValid And oFin.Status <> FinFile.FINStatus.FileValid And oFin.Status <> FinFile.FINStatus.ComponentsPlaced Then
                    oNode.Checked = True
                Else
                    oNode.Checked = False
                End If
            Next
        Catch ex As Exception
            ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
        End Try
    End Sub

    Private Sub btnFileUncheck_Click(sender As Object, e As EventArgs) Handles btnFileUncheck.Click
        Try
            For Each oNode As TreeNode In trvFINFiles.Nodes
                oNode.Checked = False
            Next
        Catch ex As Exception
            ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
        End Try
    End Sub

    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click
        Try
            EnableButtons(False, btnExitImport, Me)
            ToolStripStatusLabel1.Text = "Wait.."
            FinFile.TestIndex = -1

            ' iPartCount adds up the parts made over all files, and CreateParts adds its component
            ' and file errors to the two error counters.
            Dim iPartCount As Integer = 0
            Dim iComponentError As Integer = 0
            Dim iError As Integer = 0
            ' iCommitIntervall is the part count at which the next intermediate commit happens.
            ' With an interval of 20: 12 parts from the first file means no commit; 11 more gives
            ' 23 ≥ 20, so it commits and the next threshold becomes 23 + 20 = 43.
            Dim iCommitIntervall As Integer = Me.CommitIntervall
            ' oRes doubles as an ask-again flag: while it is OK the user is asked, after the first
            ' Yes it is no longer OK, so later commits, the final one included, run without
            ' asking, and a No aborts and leaves.
            Dim oRes As DialogResult = DialogResult.OK
            For Each oNode As TreeNode In trvFINFiles.Nodes
                If oNode.Checked Then
                    Dim oFinFile As FinFile = oNode.Tag
                    ' Checked files whose support was not found are passed over without a message.
                    If oFinFile.Status = FinFile.FINStatus.SupportFound Then
                        gFrmLog.Reference(1) = Path.GetFileName(oFinFile.FullFileName) & " " & oFinFile.Support.ToString
                        ToolStripStatusLabel1.Text = oNode.Text
                        Application.DoEvents()
                        If InterruptRequested = MyInterrupts.InterruptRequested Then
                            ' Parts made since the last commit are dropped, as after a No.
                            ClientServiceProvider.TransactionMgr.Abort()
                            ToolStripStatusLabel1.Text = "Aborted.."
                            Exit Sub
                        End If

                        ' CreateParts returns the number of parts it made for this file, and
                        ' ChkRemoveOld decides whether existing components are removed first.
                        iPartCount += oFinFile.CreateParts(iComponentError, iError, ChkRemoveOld.Checked)
                        If iCommitIntervall > 0 And iPartCount >= iCommitIntervall Then
                            ToolStripStatusLabel1.Text = iPartCount & " Parts. Computing..."
                            Application.DoEvents()
                            ' Compute runs before the question, so the model is recomputed before
                            ' the user decides.
                            ClientServiceProvider.TransactionMgr.Compute()
                            If oRes = DialogResult.OK Then
                                Dim sMsgComp As String = iPartCount & " parts created so far."
                                If iComponentError > 0 Then
                                    sMsgComp &= vbCrLf & "There were " & iComponentError & " components with errors!"
                                End If
                                sMsgComp &= vbCrLf & "Do you want to Commit the Changes?"
                                oRes = MessageBox.Show(sMsgComp, "Commit", MessageBoxButtons.YesNo)
                            Else
                                oRes = DialogResult.Yes
                            End If
                            If oRes = DialogResult.Yes Then
                                ToolStripStatusLabel1.Text = iPartCount & " Parts. Committing..."
                                Application.DoEvents()
                                ClientServiceProvider.TransactionMgr.Commit("Add Parts")
                                iCommitIntervall = iPartCount + Me.CommitIntervall
                            Else
                                ' A No drops only the work since the last commit; earlier
                                ' intermediate commits stay in the model.
                                ClientServiceProvider.TransactionMgr.Abort()
                                ToolStripStatusLabel1.Text = "Aborted."
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            Next
            ToolStripStatusLabel1.Text = iPartCount & " Parts created."
            ' With no parts made, the open transaction is aborted without asking.
            If iPartCount = 0 Then
                ClientServiceProvider.TransactionMgr.Abort()
            Else
                ClientServiceProvider.TransactionMgr.Compute()
                If oRes = DialogResult.OK Then
                    Dim sMsg As String = iPartCount & " parts created."
                    If iComponentError > 0 Then
                        sMsg &= vbCrLf & "There were " & iComponentError & " components with errors!"
                    End If
                    sMsg &= vbCrLf & "Do you want to Commit the Changes?"
                    oRes = MessageBox.Show(sMsg, "Commit", MessageBoxButtons.YesNo)
                End If
                If oRes = DialogResult.Yes Then
                    ToolStripStatusLabel1.Text = iPartCount & " Parts. Committing..."
                    Application.DoEvents()
                    ClientServiceProvider.TransactionMgr.Commit("Add Parts")
                    ToolStripStatusLabel1.Text = "Done."
                Else
                    ClientServiceProvider.TransactionMgr.Abort()
                End If
            End If
            If ToolStripStatusLabel1.Text = "Wait.." Then ToolStripStatusLabel1.Text = "Finished."

        Catch ex As Exception
            ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
        Finally
            EnableButtons(True, btnExitImport, Me)
            ' Both references are cleared so later log entries are not labelled with the last file
            ' or part.
            gFrmLog.Reference(1) = ""
            gFrmLog.Reference(2) = ""
        End Try
    End Sub

    Private Sub trvFINFiles_DragDrop(sender As Object, e As DragEventArgs) Handles trvFINFiles.DragDrop
        Try
            ' Add the dropped files to the list.
            If (e.Data.GetDataPresent(DataFormats.FileDrop)) Then
                Dim files() As String = e.Data.GetData(DataFormats.FileDrop)
                For Each sFile As String In files
                    If File.Exists(sFile) Then
                        AddToList(sFile)
                    Else
                        ' Folders are not scanned here; each path that is not a file overwrites
                        ' the status line, so only the last one stays visible.
                        ToolStripStatusLabel1.Text = "Not a file: " & sFile
                    End If
                Next
            End If
        Catch ex As Exception
            ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
        End Try
    End Sub

    Private Sub trvFINFiles_DragEnter(sender As Object, e As DragEventArgs) Handles trvFINFiles.DragEnter
        ' Check for DataFormats.FileDrop in the drag-and-
        ' drop data. If it is present, then dragging of the data is
        ' allowed to this control.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' Allow the data to be dragged to this control.
            e.Effect = DragDropEffects.Copy
        Else
            ' Do not allow the data to be dragged to this control.
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub trvFINFiles_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles trvFINFiles.NodeMouseClick
        Try

            If e.Button <> Windows.Forms.MouseButtons.Right Then Exit Sub
            Dim oNode As TreeNode = e.Node
            If oNode Is Nothing Then Exit Sub
            ' Reset first so a component from an earlier right click cannot be offered again.
            mComponent = Nothing
            If Not oNode.Parent Is Nothing Then
                ' A child node tagged with a model object stands for a support component; it is
                ' kept in mComponent and the menu then works on the file node above it.
                If Not oNode.Tag Is Nothing AndAlso TypeOf oNode.Tag Is BusinessObject Then
                    mComponent = oNode.Tag
                End If
                oNode = oNode.Parent
            End If
            Dim oFin As FinFile = oNode.Tag

            Dim oMenu As New ContextMenuStrip
            Dim oItem As ToolStripItem

            oItem = oMenu.Items.Add(Path.GetFileName(oFin.FullFileName))
            oItem.BackColor = Color.Black
            oItem.ForeColor = Color.White
            oItem.Tag = "hilite"
            AddHandler oItem.Click, AddressOf menuChoiceImport

            oItem = oMenu.Items.Add("View the file")
            oItem.Tag = "view"
            AddHandler oItem.Click, AddressOf menuChoiceImport
            ' Items that need the support are added only after the support has been resolved.
            If Not oFin.Support Is Nothing Then
                oItem = oMenu.Items.Add("Zoom to Support")
                oItem.Tag = "support"
                AddHandler oItem.Click, AddressOf menuChoiceImport
            End If
            If Not mComponent Is Nothing Then
                oItem = oMenu.Items.Add("Zoom to SupportComponent")
                oItem.Tag = "supportcomponent"
                AddHandler oItem.Click, AddressOf menuChoiceImport
            End If
            oItem = oMenu.Items.Add("Remove")
            oItem.Tag = "remove"
            AddHandler oItem.Click, AddressOf menuChoiceImport
            If Not oFin.Support Is Nothing Then
                oItem = oMenu.Items.Add("Add Parts")
                oItem.Tag = "parts"
                AddHandler oItem.Click, AddressOf menuChoiceImport
            End If

            ' Offered only to files read without a support, so the user can attach one by hand.
            If oFin.Status = FinFile.FINStatus.FileValid Then
                oItem = oMenu.Items.Add("Sekect Support")
                oItem.Tag = "selectsupport"
                AddHandler oItem.Click, AddressOf menuChoiceImport
            End If
            mActiveNode = oNode
            oMenu.Show(sender, e.Location)

        Catch ex As Exception
            ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Set by a right click on a component line, read by the "supportcomponent" choice and cleared
    ''' in the Finally of menuChoiceImport.
    ''' </summary>
    Private mComponent As BusinessObject = Nothing

    ''' <summary>
    ''' Works on the FinFile of mActiveNode; the Finally clears mActiveNode, mComponent and
    ''' Reference(1) whatever the outcome.
    ''' </summary>
    Private Sub menuChoiceImport(sender As Object, e As EventArgs)
        Try
            Try
                If mActiveNode Is Nothing Then
                    Exit Sub
                End If
                EnableButtons(False, btnExitImport, Me)

                Dim oNode As TreeNode = mActiveNode
                Dim oFin As FinFile = oNode.Tag

                Dim oItm As ToolStripMenuItem = sender
                Dim oTag = oItm.Tag
                Select Case oTag
                    Case "hilite"
                        ' If the file has no support, doHilight only removes the current
                        ' highlight.
                        doHilight(oFin.Support)
                    Case "view"
                        Shell(gParameters.Editor & " """ & oFin.FullFileName & """", AppWinStyle.NormalFocus)
                    Case "support"
                        ZoomToObject(oFin.Support)
                        ClientServiceProvider.SelectSet.SelectedObjects.Clear()
                        ClientServiceProvider.SelectSet.SelectedObjects.Add(oFin.Support)
                    Case "supportcomponent"
                        If Not mComponent Is Nothing Then
                            ZoomToObject(mComponent)
                            ClientServiceProvider.SelectSet.SelectedObjects.Clear()
                            ClientServiceProvider.SelectSet.SelectedObjects.Add(mComponent)
                        End If
                    Case "remove"
                        oNode.Remove()
                    ' Places parts for this one file with its own Compute and commit question;
                    ' CommitIntervall is not used here.
                    Case "parts"
                        Dim iComponentError As Integer = 0
                        Dim iError As Integer = 0
                        gFrmLog.Reference(1) = Path.GetFileName(oFin.FullFileName) & " " & oFin.Support.ToString
                        Dim i As Integer = oFin.CreateParts(iComponentError, iError, ChkRemoveOld.Checked)
                        ToolStripStatusLabel1.Text = i & " Parts created."
                        If i = 0 Then
                            ClientServiceProvider.TransactionMgr.Abort()
                        Else
                            ClientServiceProvider.TransactionMgr.Compute()
                            Dim sMsg As String = i & " parts created."
                            If iComponentError > 0 Then
                                sMsg &= vbCrLf & "but there were errors (see logfile)!"
                            End If
                            sMsg &= vbCrLf & "Do you want to Commit the Changes?"
                            Dim oRes As DialogResult = MessageBox.Show(sMsg, "Commit", MessageBoxButtons.YesNo)
                            If oRes = DialogResult.Yes Then
                                ClientServiceProvider.TransactionMgr.Commit("Add Parts")
                                ToolStripStatusLabel1.Text = "Done."
                            Else
                                ClientServiceProvider.TransactionMgr.Abort()
                            End If
                        End If
                        ' The highlight is removed whether the change was committed or aborted.
                        doHilight(Nothing)  ' Clear hilite
                    Case "selectsupport"
                        ToolStripStatusLabel1.Text = "Select Designed Support"
                        ' The node goes with the event so the support picked in the view can be
                        ' attached to it; mActiveNode is only cleared afterwards in the Finally.
                        RaiseEvent SelectDesignedSupport(mActiveNode, False)
                        Me.Hide()
                    Case Else
                        Debug.Print("Whats happened!")
                        mActiveNode = Nothing
                End Select
                If ToolStripStatusLabel1.Text = "Running.." Then ToolStripStatusLabel1.Text = "Finished."

            Catch ex As Exception
                ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
            End Try
        Finally
            EnableButtons(True, btnExitImport, Me)
            mActiveNode = Nothing
            mComponent = Nothing
            gFrmLog.Reference(1) = ""
        End Try
    End Sub

    ''' <summary>
    ''' The node's Tag must be a FinFile. Setting SupportFound lets the batch import and the support
    ''' menu items handle the file; the node's check mark and any old error line stay as they are.
    ''' </summary>
    Public Sub AddSupportToNode(ByVal oSupport As Ingr.SP3D.Common.Middle.BusinessObject, ByVal oNode As System.Windows.Forms.TreeNode)
        Try
            Dim oFin As FinFile = oNode.Tag
            oFin.Support = oSupport
            oFin.Status = FinFile.FINStatus.SupportFound
        Catch ex As Exception
            gFrmLog.ExceptionHandler(ex)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' One handler serves all three Help buttons; the sender decides the help topic, and Import is
    ''' the fallback.
    ''' </summary>
    Private Sub btnHelpImport_Click(sender As Object, e As EventArgs) Handles btnHelpImport.Click, btnHelpExport.Click, btnHelpTest.Click
        Dim Fh As New frmHelp()
        If sender Is btnHelpImport Then
            Fh.HelpTyp = "Import"
        ElseIf sender Is btnHelpExport Then
            Fh.HelpTyp = "Export"
        ElseIf sender Is btnHelpTest Then
            Fh.HelpTyp = "Test"
        Else
            Fh.HelpTyp = "Import"
        End If
        Fh.ShowDialog()
    End Sub

    Private Sub btnLogImport_Click(sender As Object, e As EventArgs) Handles btnLogImport.Click, btnExportLog.Click
        Application.DoEvents()
        ' Whatever text ShowLog returns is shown on the status line.
        ToolStripStatusLabel1.Text = gFrmLog.ShowLog(True)
    End Sub

    ''' <summary>
    ''' One handler serves all three exit buttons. The caption "Exit" closes the form after StopMe;
    ''' any other caption turns the click into an interrupt request, which the running loop sees at
    ''' its next DoEvents and InterruptRequested check.
    ''' </summary>
    Private Sub btnExitImport_Click(sender As Object, e As EventArgs) Handles btnExitImport.Click, btnExportExit.Click, btnExitConfig.Click
        Dim oButton As Button = sender
        If oButton.Text = "Exit" Then
            RaiseEvent StopMe()
            Me.Close()
        Else
            ConfigureHelper.InterruptRequested = ConfigureHelper.MyInterrupts.InterruptRequested
            oButton.Enabled = False
            oButton.Text = "Wait.."
        End If
    End Sub

    ''' <summary>
    ''' The object must implement IRange, otherwise the cast throws and only a log entry results.
    ''' The camera is fitted to the range box and then Zoom(factor) is applied, with 0.5 by default;
    ''' a factor of 0 skips the second step.
    ''' </summary>
    Private Sub ZoomToObject(ByVal oBoZoom As BusinessObject, Optional ByVal factor As Double = 0.5)
        Try
            Dim oRange As Ingr.SP3D.Common.Middle.IRange = oBoZoom
            Dim oMgr As GraphicViewManager = ClientServiceProvider.GraphicViewMgr
            oMgr.ActiveView.Camera.ZoomToWorldRange(oRange.Range.Low, oRange.Range.High)
            If factor <> 0 Then oMgr.ActiveView.Camera.Zoom(factor)
        Catch ex As Exception
            ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces any previous highlight; Nothing just clears it. Colour, pattern and line width come
    ''' from gParameters.
    ''' </summary>
    Private Sub doHilight(ByVal oBo As BusinessObject)
        Try
            If Not myHiliter Is Nothing Then
                myHiliter.HilitedObjects.Clear()
                myHiliter = Nothing
            End If
            If oBo Is Nothing Then Exit Sub
            myHiliter = New GraphicViewHiliter
            myHiliter.Color = gParameters.mColor
            myHiliter.LinePattern = gParameters.mPattern
            myHiliter.Weight = gParameters.mLineWidth
            myHiliter.HilitedObjects.Add(oBo)

        Catch ex As Exception
            ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
        End Try
    End Sub

    Private Sub StatusStrip1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles StatusStrip1.MouseDoubleClick
        Application.DoEvents()
        ' Left double-click shows the log and right double-click opens the parameter editor.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ToolStripStatusLabel1.Text = gFrmLog.ShowLog(True)
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            gParameters.Edit()
        End If
    End Sub

    ''' <summary>
    ''' Places design supports every 0.5 model units along the first selected straight pipe feature,
    ''' in a system picked in the dialog, commits them and stores their ids in TestSupports.
    ''' </summary>
    Private Sub btnCreateSupports_Click(sender As Object, e As EventArgs) Handles btnCreateSupports.Click
        Try
            Dim oCol As BOCollection = ClientServiceProvider.SelectSet.SelectedObjects
            If oCol.Count = 0 Then
                MessageBox.Show("No Piping feature selected!")
                Exit Sub
            End If
            ' Only the first selected object is used; the rest of the selection is ignored.
            Dim oBo As BusinessObject = oCol.Item(0)
            If Not TypeOf oBo Is PipeStraightFeature Then
                MessageBox.Show("No Piping straight feature selected!")
                Exit Sub
            End If

            Dim oFeat1 As PipeStraightFeature = oBo   ' Erstes feature
            If frmSelSystem Is Nothing Then
                frmSelSystem = New SelectSystem
                gParameters.AddProperty("PathToSystem", frmSelSystem, "The system, where to check for DesignSupports", "SupportSystem")
            End If
            ' Whether to go on depends only on SystemObject, not on the dialog result.
            frmSelSystem.ShowDialog()
            oBo = frmSelSystem.SystemObject
            If oBo Is Nothing Then Exit Sub

            Dim oPos1 As Position = oFeat1.StartLocation
            Dim oPos2 As Position = oFeat1.EndLocation
            Dim oVect As Ingr.SP3D.Common.Middle.Vector = oPos2.Subtract(oPos1)
            Dim dLength As Double = oVect.Length
            oVect.Length = 0.5
            Dim oPos As Position = oPos1
            ToolStripStatusLabel1.Text = "Creating Supports"
            Application.DoEvents()
            Dim oList As New Collection(Of RouteFeature)
            oList.Add(oFeat1)
            Dim oChilds As New Collection(Of BusinessObject)
            Dim iSup As Integer = 0
            Dim sSups As New System.Text.StringBuilder
            ' Positions run from 0.5 to the feature length in steps of 0.5, measured from the
            ' start point: a length of 1.7 gives supports at 0.5, 1.0 and 1.5, while a feature
            ' shorter than 0.5 gets none.
            For i As Double = 0.5 To dLength Step 0.5
                oVect.Length = i
                oPos = oPos1.Offset(oVect)

                ' Each support gets the chosen system as parent, the single feature in oList and
                ' an empty list of children.
                Dim oSup As Ingr.SP3D.Support.Middle.DesignSupport = New Ingr.SP3D.Support.Middle.DesignSupport(oBo, oList, oChilds, oPos)
                iSup += 1
                If sSups.Length > 0 Then
                    sSups.Append(",")
                End If
                ' The ids are joined with commas and saved in TestSupports only after the commit
                ' has gone through.
                sSups.Append(oSup.ObjectID)
            Next
            ToolStripStatusLabel1.Text = iSup & " Supports created, please wait while committing.."
            Application.DoEvents()
            ClientServiceProvider.TransactionMgr.Commit("Supports Placed")
            ToolStripStatusLabel1.Text = iSup & " Supports placed."
            gParameters.TestSupports = sSups.ToString
        Catch ex As Exception
            ToolStripStatusLabel1.Text = gFrmLog.ExceptionHandler(ex)
        End Try
    End Sub

    Private Sub btnTestClear_Click(sender As Object, e As EventArgs) Handles btnTestClear.Click
        ' Only the stored id list is emptied; the placed supports stay in the model.
        gParameters.TestSupports = ""
        ToolStripStatusLabel1.Text = "Test Supports cleared."
    End Sub

    Private Sub btnEditConfig_Click(sender As Object, e As EventArgs) Handles btnEditConfig.Click
        gParameters.Edit()
    End Sub
End Class
