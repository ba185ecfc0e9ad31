Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Client
Imports Ingr.SP3D.Common.Client.Services

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWitz
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.Export = New System.Windows.Forms.TabPage()
        Me.btnExportLog = New System.Windows.Forms.Button()
        Me.btnExportExit = New System.Windows.Forms.Button()
        Me.btnHelpExport = New System.Windows.Forms.Button()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.btnSupUncheck = New System.Windows.Forms.Button()
        Me.btnSupCheckAll = New System.Windows.Forms.Button()
        Me.btnAddSystem = New System.Windows.Forms.Button()
        Me.btnRemoveSup = New System.Windows.Forms.Button()
        Me.btnAddSup = New System.Windows.Forms.Button()
        Me.btnSelExpDir = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtExportDir = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.trvExport = New System.Windows.Forms.TreeView()
        Me.Import = New System.Windows.Forms.TabPage()
        Me.btnLogImport = New System.Windows.Forms.Button()
        Me.btnExitImport = New System.Windows.Forms.Button()
        Me.btnHelpImport = New System.Windows.Forms.Button()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnFileUncheck = New System.Windows.Forms.Button()
        Me.btnFileCheckAll = New System.Windows.Forms.Button()
        Me.trvFINFiles = New System.Windows.Forms.TreeView()
        Me.btnAddDir = New System.Windows.Forms.Button()
        Me.btnRemoveFile = New System.Windows.Forms.Button()
        Me.btnAddFile = New System.Windows.Forms.Button()
        Me.TabConfig = New System.Windows.Forms.TabPage()
        Me.btnExitConfig = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.NrUDCommit = New System.Windows.Forms.NumericUpDown()
        Me.ChkRemoveOld = New System.Windows.Forms.CheckBox()
        Me.btnEditConfig = New System.Windows.Forms.Button()
        Me.TabTest = New System.Windows.Forms.TabPage()
        Me.btnTestClear = New System.Windows.Forms.Button()
        Me.btnHelpTest = New System.Windows.Forms.Button()
        Me.btnCreateSupports = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.TabControl1.SuspendLayout
        Me.Export.SuspendLayout
        Me.Import.SuspendLayout
        Me.TabConfig.SuspendLayout
        CType(Me.NrUDCommit,System.ComponentModel.ISupportInitialize).BeginInit
        Me.TabTest.SuspendLayout
        Me.SuspendLayout
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top  _
            Or System.Windows.Forms.AnchorStyles.Bottom)  _
            Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.Export)
        Me.TabControl1.Controls.Add(Me.Import)
        Me.TabControl1.Controls.Add(Me.TabConfig)
        Me.TabControl1.Controls.Add(Me.TabTest)
        Me.TabControl1.Location = New System.Drawing.Point(0, 2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(684, 309)
        Me.TabControl1.TabIndex = 0
        '
        'Export
        '
        Me.Export.Controls.Add(Me.btnExportLog)
        Me.Export.Controls.Add(Me.btnExportExit)
        Me.Export.Controls.Add(Me.btnHelpExport)
        Me.Export.Controls.Add(Me.btnExport)
        Me.Export.Controls.Add(Me.btnSupUncheck)
        Me.Export.Controls.Add(Me.btnSupCheckAll)
        Me.Export.Controls.Add(Me.btnAddSystem)
        Me.Export.Controls.Add(Me.btnRemoveSup)
        Me.Export.Controls.Add(Me.btnAddSup)
        Me.Export.Controls.Add(Me.btnSelExpDir)
        Me.Export.Controls.Add(Me.Label2)
        Me.Export.Controls.Add(Me.txtExportDir)
        Me.Export.Controls.Add(Me.Label1)
        Me.Export.Controls.Add(Me.trvExport)
        Me.Export.Location = New System.Drawing.Point(4, 22)
        Me.Export.Name = "Export"
        Me.Export.Padding = New System.Windows.Forms.Padding(3)
        Me.Export.Size = New System.Drawing.Size(676, 283)
        Me.Export.TabIndex = 0
        Me.Export.Text = "Export"
        Me.Export.UseVisualStyleBackColor = true
        '
        'btnExportLog
        '
        Me.btnExportLog.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnExportLog.Location = New System.Drawing.Point(534, 252)
        Me.btnExportLog.Name = "btnExportLog"
        Me.btnExportLog.Size = New System.Drawing.Size(64, 25)
        Me.btnExportLog.TabIndex = 21
        Me.btnExportLog.Text = "View Log"
        Me.btnExportLog.UseVisualStyleBackColor = true
        '
        'btnExportExit
        '
        Me.btnExportExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnExportExit.Location = New System.Drawing.Point(81, 252)
        Me.btnExportExit.Name = "btnExportExit"
        Me.btnExportExit.Size = New System.Drawing.Size(64, 25)
        Me.btnExportExit.TabIndex = 20
        Me.btnExportExit.Text = "Exit"
        Me.btnExportExit.UseVisualStyleBackColor = true
        '
        'btnHelpExport
        '
        Me.btnHelpExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnHelpExport.Location = New System.Drawing.Point(604, 252)
        Me.btnHelpExport.Name = "btnHelpExport"
        Me.btnHelpExport.Size = New System.Drawing.Size(64, 25)
        Me.btnHelpExport.TabIndex = 19
        Me.btnHelpExport.Text = "Help"
        Me.btnHelpExport.UseVisualStyleBackColor = true
        '
        'btnExport
        '
        Me.btnExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnExport.Location = New System.Drawing.Point(11, 252)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(64, 25)
        Me.btnExport.TabIndex = 18
        Me.btnExport.Text = "Export"
        Me.btnExport.UseVisualStyleBackColor = true
        '
        'btnSupUncheck
        '
        Me.btnSupUncheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnSupUncheck.Location = New System.Drawing.Point(584, 183)
        Me.btnSupUncheck.Name = "btnSupUncheck"
        Me.btnSupUncheck.Size = New System.Drawing.Size(84, 27)
        Me.btnSupUncheck.TabIndex = 17
        Me.btnSupUncheck.Text = "Uncheck All"
        Me.btnSupUncheck.UseVisualStyleBackColor = true
        '
        'btnSupCheckAll
        '
        Me.btnSupCheckAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnSupCheckAll.Location = New System.Drawing.Point(584, 150)
        Me.btnSupCheckAll.Name = "btnSupCheckAll"
        Me.btnSupCheckAll.Size = New System.Drawing.Size(84, 27)
        Me.btnSupCheckAll.TabIndex = 16
        Me.btnSupCheckAll.Text = "Check All"
        Me.btnSupCheckAll.UseVisualStyleBackColor = true
        '
        'btnAddSystem
        '
        Me.btnAddSystem.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnAddSystem.Location = New System.Drawing.Point(584, 94)
        Me.btnAddSystem.Name = "btnAddSystem"
        Me.btnAddSystem.Size = New System.Drawing.Size(84, 36)
        Me.btnAddSystem.TabIndex = 15
        Me.btnAddSystem.Text = "Add Supports in System"
        Me.btnAddSystem.UseVisualStyleBackColor = true
        '
        'btnRemoveSup
        '
        Me.btnRemoveSup.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnRemoveSup.Location = New System.Drawing.Point(584, 51)
        Me.btnRemoveSup.Name = "btnRemoveSup"
        Me.btnRemoveSup.Size = New System.Drawing.Size(84, 37)
        Me.btnRemoveSup.TabIndex = 14
        Me.btnRemoveSup.Text = "Remove Supports"
        Me.btnRemoveSup.UseVisualStyleBackColor = true
        '
        'btnAddSup
        '
        Me.btnAddSup.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnAddSup.Location = New System.Drawing.Point(584, 18)
        Me.btnAddSup.Name = "btnAddSup"
        Me.btnAddSup.Size = New System.Drawing.Size(84, 27)
        Me.btnAddSup.TabIndex = 13
        Me.btnAddSup.Text = "Add Support"
        Me.btnAddSup.UseVisualStyleBackColor = true
        '
        'btnSelExpDir
        '
        Me.btnSelExpDir.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnSelExpDir.Location = New System.Drawing.Point(514, 216)
        Me.btnSelExpDir.Name = "btnSelExpDir"
        Me.btnSelExpDir.Size = New System.Drawing.Size(64, 25)
        Me.btnSelExpDir.TabIndex = 4
        Me.btnSelExpDir.Text = "Select"
        Me.btnSelExpDir.UseVisualStyleBackColor = true
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = true
        Me.Label2.Location = New System.Drawing.Point(6, 222)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(147, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Directory to place Export files:"
        '
        'txtExportDir
        '
        Me.txtExportDir.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtExportDir.Location = New System.Drawing.Point(159, 221)
        Me.txtExportDir.Name = "txtExportDir"
        Me.txtExportDir.Size = New System.Drawing.Size(349, 20)
        Me.txtExportDir.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = true
        Me.Label1.Location = New System.Drawing.Point(8, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(364, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "List of Designed Supports to export   (Use right mouse menu for processing!)"
        '
        'trvExport
        '
        Me.trvExport.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)  _
            Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.trvExport.CheckBoxes = true
        Me.trvExport.Location = New System.Drawing.Point(9, 23)
        Me.trvExport.Name = "trvExport"
        Me.trvExport.Size = New System.Drawing.Size(570, 187)
        Me.trvExport.TabIndex = 0
        '
        'Import
        '
        Me.Import.Controls.Add(Me.btnLogImport)
        Me.Import.Controls.Add(Me.btnExitImport)
        Me.Import.Controls.Add(Me.btnHelpImport)
        Me.Import.Controls.Add(Me.btnImport)
        Me.Import.Controls.Add(Me.Label3)
        Me.Import.Controls.Add(Me.btnFileUncheck)
        Me.Import.Controls.Add(Me.btnFileCheckAll)
        Me.Import.Controls.Add(Me.trvFINFiles)
        Me.Import.Controls.Add(Me.btnAddDir)
        Me.Import.Controls.Add(Me.btnRemoveFile)
        Me.Import.Controls.Add(Me.btnAddFile)
        Me.Import.Location = New System.Drawing.Point(4, 22)
        Me.Import.Name = "Import"
        Me.Import.Padding = New System.Windows.Forms.Padding(3)
        Me.Import.Size = New System.Drawing.Size(676, 283)
        Me.Import.TabIndex = 1
        Me.Import.Text = "Import"
        Me.Import.UseVisualStyleBackColor = true
        '
        'btnLogImport
        '
        Me.btnLogImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnLogImport.Location = New System.Drawing.Point(530, 243)
        Me.btnLogImport.Name = "btnLogImport"
        Me.btnLogImport.Size = New System.Drawing.Size(64, 25)
        Me.btnLogImport.TabIndex = 28
        Me.btnLogImport.Text = "View Log"
        Me.btnLogImport.UseVisualStyleBackColor = true
        '
        'btnExitImport
        '
        Me.btnExitImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnExitImport.Location = New System.Drawing.Point(77, 243)
        Me.btnExitImport.Name = "btnExitImport"
        Me.btnExitImport.Size = New System.Drawing.Size(64, 25)
        Me.btnExitImport.TabIndex = 27
        Me.btnExitImport.Text = "Exit"
        Me.btnExitImport.UseVisualStyleBackColor = true
        '
        'btnHelpImport
        '
        Me.btnHelpImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnHelpImport.Location = New System.Drawing.Point(600, 243)
        Me.btnHelpImport.Name = "btnHelpImport"
        Me.btnHelpImport.Size = New System.Drawing.Size(64, 25)
        Me.btnHelpImport.TabIndex = 26
        Me.btnHelpImport.Text = "Help"
        Me.btnHelpImport.UseVisualStyleBackColor = true
        '
        'btnImport
        '
        Me.btnImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnImport.Location = New System.Drawing.Point(7, 243)
        Me.btnImport.Name = "btnImport"
        Me.btnImport.Size = New System.Drawing.Size(64, 25)
        Me.btnImport.TabIndex = 25
        Me.btnImport.Text = "Import"
        Me.btnImport.UseVisualStyleBackColor = true
        '
        'Label3
        '
        Me.Label3.AutoSize = true
        Me.Label3.Location = New System.Drawing.Point(6, 10)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(283, 13)
        Me.Label3.TabIndex = 24
        Me.Label3.Text = "List of .stk Files,      (Use right mouse menu for processing!)"
        '
        'btnFileUncheck
        '
        Me.btnFileUncheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnFileUncheck.Location = New System.Drawing.Point(580, 170)
        Me.btnFileUncheck.Name = "btnFileUncheck"
        Me.btnFileUncheck.Size = New System.Drawing.Size(84, 27)
        Me.btnFileUncheck.TabIndex = 23
        Me.btnFileUncheck.Text = "Uncheck All"
        Me.btnFileUncheck.UseVisualStyleBackColor = true
        '
        'btnFileCheckAll
        '
        Me.btnFileCheckAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnFileCheckAll.Location = New System.Drawing.Point(580, 137)
        Me.btnFileCheckAll.Name = "btnFileCheckAll"
        Me.btnFileCheckAll.Size = New System.Drawing.Size(84, 27)
        Me.btnFileCheckAll.TabIndex = 22
        Me.btnFileCheckAll.Text = "Check All"
        Me.btnFileCheckAll.UseVisualStyleBackColor = true
        '
        'trvFINFiles
        '
        Me.trvFINFiles.AllowDrop = true
        Me.trvFINFiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)  _
            Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.trvFINFiles.CheckBoxes = true
        Me.trvFINFiles.Location = New System.Drawing.Point(6, 29)
        Me.trvFINFiles.Name = "trvFINFiles"
        Me.trvFINFiles.Size = New System.Drawing.Size(568, 181)
        Me.trvFINFiles.TabIndex = 21
        '
        'btnAddDir
        '
        Me.btnAddDir.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnAddDir.Location = New System.Drawing.Point(580, 95)
        Me.btnAddDir.Name = "btnAddDir"
        Me.btnAddDir.Size = New System.Drawing.Size(84, 27)
        Me.btnAddDir.TabIndex = 20
        Me.btnAddDir.Text = "Add Directory"
        Me.btnAddDir.UseVisualStyleBackColor = true
        '
        'btnRemoveFile
        '
        Me.btnRemoveFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnRemoveFile.Location = New System.Drawing.Point(580, 62)
        Me.btnRemoveFile.Name = "btnRemoveFile"
        Me.btnRemoveFile.Size = New System.Drawing.Size(84, 27)
        Me.btnRemoveFile.TabIndex = 19
        Me.btnRemoveFile.Text = "Remove File"
        Me.btnRemoveFile.UseVisualStyleBackColor = true
        '
        'btnAddFile
        '
        Me.btnAddFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnAddFile.Location = New System.Drawing.Point(580, 29)
        Me.btnAddFile.Name = "btnAddFile"
        Me.btnAddFile.Size = New System.Drawing.Size(84, 27)
        Me.btnAddFile.TabIndex = 18
        Me.btnAddFile.Text = "Add File"
        Me.btnAddFile.UseVisualStyleBackColor = true
        '
        'TabConfig
        '
        Me.TabConfig.Controls.Add(Me.btnExitConfig)
        Me.TabConfig.Controls.Add(Me.Label5)
        Me.TabConfig.Controls.Add(Me.Label4)
        Me.TabConfig.Controls.Add(Me.NrUDCommit)
        Me.TabConfig.Controls.Add(Me.ChkRemoveOld)
        Me.TabConfig.Controls.Add(Me.btnEditConfig)
        Me.TabConfig.Location = New System.Drawing.Point(4, 22)
        Me.TabConfig.Name = "TabConfig"
        Me.TabConfig.Size = New System.Drawing.Size(676, 283)
        Me.TabConfig.TabIndex = 3
        Me.TabConfig.Text = "Configuration"
        Me.TabConfig.UseVisualStyleBackColor = true
        '
        'btnExitConfig
        '
        Me.btnExitConfig.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnExitConfig.Location = New System.Drawing.Point(157, 243)
        Me.btnExitConfig.Name = "btnExitConfig"
        Me.btnExitConfig.Size = New System.Drawing.Size(64, 25)
        Me.btnExitConfig.TabIndex = 28
        Me.btnExitConfig.Text = "Exit"
        Me.btnExitConfig.UseVisualStyleBackColor = true
        '
        'Label5
        '
        Me.Label5.AutoSize = true
        Me.Label5.Location = New System.Drawing.Point(200, 75)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(146, 13)
        Me.Label5.TabIndex = 23
        Me.Label5.Text = "If <=0 only one commit at end"
        '
        'Label4
        '
        Me.Label4.AutoSize = true
        Me.Label4.Location = New System.Drawing.Point(24, 73)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(78, 13)
        Me.Label4.TabIndex = 22
        Me.Label4.Text = "Commit interval"
        '
        'NrUDCommit
        '
        Me.NrUDCommit.Location = New System.Drawing.Point(108, 73)
        Me.NrUDCommit.Name = "NrUDCommit"
        Me.NrUDCommit.Size = New System.Drawing.Size(77, 20)
        Me.NrUDCommit.TabIndex = 21
        '
        'ChkRemoveOld
        '
        Me.ChkRemoveOld.AutoSize = true
        Me.ChkRemoveOld.Location = New System.Drawing.Point(27, 35)
        Me.ChkRemoveOld.Name = "ChkRemoveOld"
        Me.ChkRemoveOld.Size = New System.Drawing.Size(300, 17)
        Me.ChkRemoveOld.TabIndex = 20
        Me.ChkRemoveOld.Text = "Remove Old Obdazo Components when Importing file"
        Me.ChkRemoveOld.UseVisualStyleBackColor = true
        '
        'btnEditConfig
        '
        Me.btnEditConfig.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnEditConfig.Location = New System.Drawing.Point(8, 243)
        Me.btnEditConfig.Name = "btnEditConfig"
        Me.btnEditConfig.Size = New System.Drawing.Size(132, 25)
        Me.btnEditConfig.TabIndex = 19
        Me.btnEditConfig.Text = "Edit Configuration"
        Me.btnEditConfig.UseVisualStyleBackColor = true
        '
        'TabTest
        '
        Me.TabTest.Controls.Add(Me.btnTestClear)
        Me.TabTest.Controls.Add(Me.btnHelpTest)
        Me.TabTest.Controls.Add(Me.btnCreateSupports)
        Me.TabTest.Location = New System.Drawing.Point(4, 22)
        Me.TabTest.Name = "TabTest"
        Me.TabTest.Size = New System.Drawing.Size(676, 283)
        Me.TabTest.TabIndex = 2
        Me.TabTest.Text = "Test"
        Me.TabTest.UseVisualStyleBackColor = true
        '
        'btnTestClear
        '
        Me.btnTestClear.Location = New System.Drawing.Point(41, 77)
        Me.btnTestClear.Name = "btnTestClear"
        Me.btnTestClear.Size = New System.Drawing.Size(137, 23)
        Me.btnTestClear.TabIndex = 21
        Me.btnTestClear.Text = "Clear"
        Me.btnTestClear.UseVisualStyleBackColor = true
        '
        'btnHelpTest
        '
        Me.btnHelpTest.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnHelpTest.Location = New System.Drawing.Point(588, 241)
        Me.btnHelpTest.Name = "btnHelpTest"
        Me.btnHelpTest.Size = New System.Drawing.Size(64, 25)
        Me.btnHelpTest.TabIndex = 20
        Me.btnHelpTest.Text = "Help"
        Me.btnHelpTest.UseVisualStyleBackColor = true
        '
        'btnCreateSupports
        '
        Me.btnCreateSupports.Location = New System.Drawing.Point(41, 23)
        Me.btnCreateSupports.Name = "btnCreateSupports"
        Me.btnCreateSupports.Size = New System.Drawing.Size(137, 23)
        Me.btnCreateSupports.TabIndex = 0
        Me.btnCreateSupports.Text = "Create Supports"
        Me.btnCreateSupports.UseVisualStyleBackColor = true
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 314)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(684, 22)
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'frmWitz
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(684, 336)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "frmWitz"
        Me.Text = "frmWitz"
        Me.TabControl1.ResumeLayout(false)
        Me.Export.ResumeLayout(false)
        Me.Export.PerformLayout
        Me.Import.ResumeLayout(false)
        Me.Import.PerformLayout
        Me.TabConfig.ResumeLayout(false)
        Me.TabConfig.PerformLayout
        CType(Me.NrUDCommit,System.ComponentModel.ISupportInitialize).EndInit
        Me.TabTest.ResumeLayout(false)
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents Export As System.Windows.Forms.TabPage
    Friend WithEvents Import As System.Windows.Forms.TabPage
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents btnExportLog As System.Windows.Forms.Button
    Friend WithEvents btnExportExit As System.Windows.Forms.Button
    Friend WithEvents btnHelpExport As System.Windows.Forms.Button
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents btnSupUncheck As System.Windows.Forms.Button
    Friend WithEvents btnSupCheckAll As System.Windows.Forms.Button
    Friend WithEvents btnAddSystem As System.Windows.Forms.Button
    Friend WithEvents btnRemoveSup As System.Windows.Forms.Button
    Friend WithEvents btnAddSup As System.Windows.Forms.Button
    Friend WithEvents btnSelExpDir As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtExportDir As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents trvExport As System.Windows.Forms.TreeView
    Friend WithEvents btnLogImport As System.Windows.Forms.Button
    Friend WithEvents btnExitImport As System.Windows.Forms.Button
    Friend WithEvents btnHelpImport As System.Windows.Forms.Button
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnFileUncheck As System.Windows.Forms.Button
    Friend WithEvents btnFileCheckAll As System.Windows.Forms.Button
    Friend WithEvents trvFINFiles As System.Windows.Forms.TreeView
    Friend WithEvents btnAddDir As System.Windows.Forms.Button
    Friend WithEvents btnRemoveFile As System.Windows.Forms.Button
    Friend WithEvents btnAddFile As System.Windows.Forms.Button
    Friend WithEvents TabTest As System.Windows.Forms.TabPage
    Friend WithEvents btnCreateSupports As System.Windows.Forms.Button
    Friend WithEvents TabConfig As System.Windows.Forms.TabPage
    Friend WithEvents btnEditConfig As System.Windows.Forms.Button
    Friend WithEvents ChkRemoveOld As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents NrUDCommit As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnExitConfig As System.Windows.Forms.Button
    Friend WithEvents btnHelpTest As System.Windows.Forms.Button
    Friend WithEvents btnTestClear As System.Windows.Forms.Button

End Class
