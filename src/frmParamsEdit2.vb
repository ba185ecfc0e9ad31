' A modal dialog edits one parameter value as text. Edit picks an input control from the
' parameter's runtime type and its codelist string, shows the form, and returns what EndWithOk
' stored. Every editor's value is copied into txtBox1 before TestValue checks it, so txtBox1
' carries the result. When a unit object is passed, the unit combos and decimal places write into
' that same object while the dialog is open, and Cancel restores the values saved at entry. Edit
' returns 1 for a change, 0 for none and -1 with sMsg set on failure.
Imports System.Reflection

Public Class frmParamsEdit2

  'An enumerating type to define the UI User Interface for Types of the Parameter
  Dim myOp As frmParameter.lParameter

  Dim mySp3dUnit As frmParameter.Sp3dUnit ' Values of SP3D Unit Settings or nothing
  Dim Sp3dUnitAtStart As frmParameter.Sp3dUnit ' Copy of the units as passed in, put back by Cancel
  Dim bUnitModified As Boolean ' Set to True when one of the SP3D Unit value is modified
  ''' <summary>
  ''' Both start as the text shown at entry. ModifiedValue is replaced only after TestValue accepts
  ''' the input in EndWithOk, so closing the dialog any other way returns the entry text.
  ''' </summary>
  Dim OriginalValue As String
  Dim ModifiedValue As String
  ''' <summary>
  ''' True only for the "*checkbox" codelist. It makes EndWithOk build the value from the checked
  ''' items instead of from the visible control.
  ''' </summary>
  Dim EnumAsCheckBox As Boolean

  ''' <summary>
  ''' Created during Edit for "*multiline" codelists. Nothing means no multiline editor is active,
  ''' which btnDefault and EndWithOk test.
  ''' </summary>
  Dim oRichText As RichTextBox = Nothing

  Private Enum FileSelect
    AnyFile = 0
    ReadFile
    WriteFile
    Directory
  End Enum
  ''' <summary>
  ''' Chosen in Edit from the codelist prefix and read by btnSelectFile to pick the open, save or
  ''' folder dialog.
  ''' </summary>
  Dim lFileWrite As FileSelect

  ''' <summary>
  ''' Carries a format text and one argument, as in "Unknown Codelistinfo: {0}".
  ''' </summary>
  Public Event Message(ByVal sText As String, ByVal p1 As String)

  ''' <summary>
  ''' Returns 1 when the accepted text differs from the entry text or a unit setting changed, and 0
  ''' otherwise. It returns -1 with sMsg set for an unknown type, an unknown codelist or an
  ''' exception. NewValue is assigned only when the dialog was actually shown.
  ''' </summary>
  Friend Function Edit(ByRef sMsg As String, ByVal oP As frmParameter.lParameter, ByVal sCurrentValue As String, ByRef NewValue As String, ByVal oSp3dUnit As frmParameter.Sp3dUnit) As Integer
    Try
      Edit = -1
      myOp = oP
      mySp3dUnit = oSp3dUnit
      If oSp3dUnit IsNot Nothing Then Sp3dUnitAtStart = New frmParameter.Sp3dUnit(oSp3dUnit)
      bUnitModified = False

      oRichText = Nothing
      EnumAsCheckBox = False
      txtBox1.Visible = False
      cmbBox1.Visible = False
      btnSelectFile.Visible = False
      txtFile.Visible = False
      grpSp3dUnit.Visible = False

      cmbBox1.Items.Clear()
      'textbox und Auswahlbox an gleicher Stelle
      txtBox1.Top = cmbBox1.Top
      txtFile.Top = cmbBox1.Top
      btnSelectFile.Top = cmbBox1.Top
      CheckedListBox1.Top = cmbBox1.Top

      lblText.Text = "Edit " & myOp.Name

      'hier entscheiden welche eingabebox eingeblendet wird
      Select Case myOp.Type.ToString
        ' Types are matched by their full name text. The value goes into both txtBox1 and cmbBox1,
        ' so either one can be shown later when the codelist overrides this choice.
        Case "System.String", "System.Int32", "System.Int64", "Ingr.SP3D.Common.Middle.BusinessObject"
          txtBox1.Text = sCurrentValue
          cmbBox1.Text = txtBox1.Text
          txtBox1.Visible = True

        ' A nullable double has the type name "System.Nullable`1[System.Double]". Only these two
        ' double cases set up the unit group.
        Case "System.Double", "System.Nullable`1[System.Double]"
          txtBox1.Text = sCurrentValue
          cmbBox1.Text = txtBox1.Text
          txtBox1.Visible = True
          If Not mySp3dUnit Is Nothing Then SetupSp3dUnits(oSp3dUnit)

        ' The fixed items are added before Text is set, so a current value of "True" or "False"
        ' matches an item.
        Case "System.Boolean"
          cmbBox1.Items.Clear()
          cmbBox1.Items.Add("True")
          cmbBox1.Items.Add("False")

          cmbBox1.Text = sCurrentValue
          txtBox1.Text = cmbBox1.Text
          cmbBox1.Visible = True

        Case "System.Drawing.Color"
          cmbBox1.Text = sCurrentValue
          txtBox1.Text = cmbBox1.Text
          cmbBox1.Visible = True

        Case "System.Text.StringBuilder"
          txtBox1.Text = sCurrentValue
          cmbBox1.Text = txtBox1.Text
          txtBox1.Visible = True

        Case Else
          ' Enums arrive here because their type names vary. Any other type ends Edit with -1
          ' before the form is shown.
          If myOp.ExactType.IsEnum Then
            cmbBox1.Text = sCurrentValue
            txtBox1.Text = cmbBox1.Text
            cmbBox1.Visible = True
          Else
            sMsg = "Unknown Type: " & myOp.Type.ToString
            Exit Function
          End If

      End Select

      ' A non-empty codelist overrides the control chosen above, and its forms are tested in this
      ' order.
      If myOp.sCodelist <> "" Then
        ' Field can be read from File
        If myOp.sCodelist.StartsWith("FILE|") Then
          ' The current value moves from txtBox1 to txtFile. EndWithOk later reads txtFile back
          ' into txtBox1, because txtFile is the visible editor.
          txtFile.Text = txtBox1.Text
          txtBox1.Visible = False
          txtFile.Visible = True
          cmbBox1.Visible = False
          btnSelectFile.Visible = True
          lFileWrite = FileSelect.AnyFile

        ElseIf myOp.sCodelist.StartsWith("FILER|") Then
          txtFile.Text = txtBox1.Text
          txtBox1.Visible = False
          txtFile.Visible = True
          cmbBox1.Visible = False
          btnSelectFile.Visible = True
          lFileWrite = FileSelect.ReadFile

        ElseIf myOp.sCodelist.StartsWith("FILEW|") Then
          txtFile.Text = txtBox1.Text
          txtBox1.Visible = False
          txtFile.Visible = True
          cmbBox1.Visible = False
          btnSelectFile.Visible = True
          lFileWrite = FileSelect.WriteFile

        ElseIf myOp.sCodelist.StartsWith("DIRECTORY") Then
          txtFile.Text = txtBox1.Text
          txtBox1.Visible = False
          txtFile.Visible = True
          cmbBox1.Visible = False
          btnSelectFile.Visible = True
          lFileWrite = FileSelect.Directory

        ElseIf InStr(myOp.sCodelist, "|") > 0 Then
          cmbBox1.Items.Clear()
          For Each sEntry As String In Split(myOp.sCodelist, "|")
            cmbBox1.Items.Add(sEntry)
          Next

          cmbBox1.Visible = True
          txtBox1.Visible = False

        ElseIf myOp.sCodelist.StartsWith("*") Then

          ' ToLower makes the match case-insensitive, so "*CheckBox" also selects the checked
          ' list.
          If myOp.sCodelist.ToLower = "*checkbox" Then
            EnumAsCheckBox = True
            cmbBox1.Visible = False
            DisplayEnumWithCheckbox(sCurrentValue)
            CheckedListBox1.Visible = True
            Me.Height = 250
          ElseIf myOp.sCodelist.ToLower.StartsWith("*list=") Then
            ' Substring(6) drops "*list=", so "*list=Names" looks up the property "Names" on the
            ' parameter's object by reflection. That property must return a String array.
            Dim sPropName As String = myOp.sCodelist.Substring(6)
            Dim oProp As PropertyInfo = myOp.oObject.GetType().GetProperty(sPropName)
            Dim oValue As Object = oProp.GetValue(myOp.oObject, Nothing)
            Dim aEnum As String() = CType(oValue, String())

            cmbBox1.Items.Clear()
            For Each sEntry As String In aEnum
              cmbBox1.Items.Add(sEntry)
            Next

            cmbBox1.Visible = True
            txtBox1.Visible = False

          ElseIf myOp.sCodelist.ToLower.StartsWith("*multiline") Then
            ' The rich text box is built with the text box's size, and anchoring on all sides lets
            ' it grow when the form height is raised to 250.
            oRichText = New RichTextBox
            Me.Controls.Add(oRichText)
            oRichText.Top = cmbBox1.Top
            oRichText.Left = cmbBox1.Left
            oRichText.Width = txtBox1.Width
            oRichText.Height = txtBox1.Height
            oRichText.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            oRichText.Text = sCurrentValue
            txtBox1.Visible = False
            Me.Height = 250

          Else
            RaiseEvent Message("Unknown Codelistinfo: {0}", myOp.sCodelist)
          End If

        Else
          ' Oeffne Code list
          Dim oCodeListInfo As Ingr.SP3D.Common.Middle.Services.CodelistInformation = Nothing
          ' Any failure while reaching the metadata manager leaves oCodeListInfo as Nothing, which
          ' is then reported as an unknown codelist.
          Try
            oCodeListInfo = CType(Ingr.SP3D.Common.Middle.Services.MiddleServiceProvider.SiteMgr.ConnectSite, Ingr.SP3D.Common.Middle.Services.SP3DConnection).MetadataMgr.GetCodelistInfo(myOp.sCodelist, "")

          Catch ex As Exception
          End Try

          If oCodeListInfo Is Nothing Then
            sMsg = "Unknwon codelist: " & myOp.sCodelist
            Return -1
          End If

          cmbBox1.Items.Clear()
          ' Member names, not display names, fill the list, so the name becomes the stored value.
          For Each oMember As Ingr.SP3D.Common.Middle.Services.CodelistItem In oCodeListInfo.CodelistMembers
            cmbBox1.Items.Add(oMember.Name)
            Debug.Print(oMember.Name & " - " & oMember.DisplayName & " - " & oMember.ShortDisplayName & " - " & oMember.Value)
          Next

          cmbBox1.Visible = True
          txtBox1.Visible = False

        End If
        'daten auflisten
      ElseIf myOp.Type.ToString = "System.Drawing.Color" Then
        cmbBox1.Items.Clear()
        Dim s As String
        For Each s In System.Enum.GetNames(GetType(KnownColor))
          cmbBox1.Items.Add(s)
        Next

        cmbBox1.Visible = True
        txtBox1.Visible = False

      ElseIf myOp.ExactType.IsEnum Then
        cmbBox1.Items.Clear()
        Dim fiField As FieldInfo
        ' Only literal fields are enum members. An enum type also has the instance field value__,
        ' which this test skips.
        For Each fiField In myOp.ExactType.GetFields()
          If fiField.IsLiteral Then
            cmbBox1.Items.Add(fiField.Name)
          End If
        Next
      End If

      ' Both values start equal, so Edit returns 0 unless OK stores different text or a unit
      ' changed.
      OriginalValue = txtBox1.Text
      ModifiedValue = txtBox1.Text
      ' ShowDialog blocks until EndWithOk or Cancel hides the form. Hiding ends the modal loop but
      ' keeps the instance for the next call.
      Me.ShowDialog()
      NewValue = ModifiedValue
      If ModifiedValue <> OriginalValue Or bUnitModified Then
        Return 1
      End If

      Return 0
    Catch ex As Exception
      Edit = -1
      sMsg = ex.ToString
    End Try
  End Function

  Private Sub btnDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDefault.Click
    ' If we have already an item from ParamList
    ' show its (maybe) modified value
    ' else show the default value
    If myOp.oLVItem Is Nothing Then
      cmbBox1.Text = myOp.FormatValue(myOp.Default_Value)
    Else
      cmbBox1.Text = myOp.oLVItem.SubItems(2).Text
    End If

    ' The value is pushed into every editor so that whichever one is visible shows it.
    txtBox1.Text = cmbBox1.Text
    txtFile.Text = cmbBox1.Text
    If EnumAsCheckBox Then
      DisplayEnumWithCheckbox(cmbBox1.Text)
    End If
    If oRichText IsNot Nothing Then oRichText.Text = cmbBox1.Text

  End Sub

  Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
    EndWithOk()
  End Sub

  ''' <summary>
  ''' The editor's value is copied into txtBox1 in this priority: checked list, combo box, file box,
  ''' rich text. A value that fails TestValue shows a message and leaves the form open with nothing
  ''' stored.
  ''' </summary>
  Private Sub EndWithOk()
    ' need to convert from CheckboxList ti bitstream
    If EnumAsCheckBox Then
      Dim sValues As New System.Text.StringBuilder
      ' Used when no nonzero flag is checked. With members None=0, Read=1 and Write=2, checking
      ' Read and Write gives "Read+Write", while checking nothing gives "None".
      Dim sEmpty As String = "0"

      ' With nothing checked, the zero member's name is still used when the enum has one.
      If CheckedListBox1.CheckedItems.Count = 0 Then
        For Each oItem As Object In CheckedListBox1.Items
          If CInt(oItem) = 0 Then
            sEmpty = oItem.ToString
            Exit For
          End If
        Next
      Else
        For Each oItem As Object In CheckedListBox1.CheckedItems
          If CInt(oItem) = 0 Then
            sEmpty = oItem.ToString
          Else
            If sValues.Length > 0 Then sValues.Append("+")
            sValues.Append(oItem.ToString)
          End If
        Next
      End If

      If sValues.Length = 0 Then
        txtBox1.Text = sEmpty
      Else
        txtBox1.Text = sValues.ToString
      End If

    ElseIf cmbBox1.Visible Then
      txtBox1.Text = cmbBox1.Text

    ElseIf txtFile.Visible Then
      txtBox1.Text = txtFile.Text

    ElseIf Not oRichText Is Nothing Then
      txtBox1.Text = oRichText.Text

    End If

    Dim sMsg As String = String.Empty
    Dim DefaultValue As Double = 0
    ' A rejected value exits before ModifiedValue and the units are touched.
    If Not myOp.TestValue(txtBox1.Text, sMsg, DefaultValue) Then
      MessageBox.Show(sMsg, myOp.Name, MessageBoxButtons.OK)
      Exit Sub
    End If

    ModifiedValue = txtBox1.Text

    ' Additional checks for Sp3d Unit Settings
    If Not mySp3dUnit Is Nothing Then
      ' Text that is not a whole number, such as "" or "-", leaves the decimal places as they are.
      Dim iChangeValue As Short
      ' TryParse keeps an out-of-range entry such as "40000" from changing the decimal places.
      If Short.TryParse(txtDecimalPlaces.Text, iChangeValue) AndAlso iChangeValue <> mySp3dUnit.iDecimalPlaces Then
        bUnitModified = True
        mySp3dUnit.iDecimalPlaces = iChangeValue
      End If
      ' The combo handler has already applied these units. Repeating the check here also covers
      ' text typed into a combo without any change of selection.
      mySp3dUnit.iPrimaryUnit = mySp3dUnit.CheckUnit(cmbPrimary.Text, mySp3dUnit.iPrimaryUnit, bUnitModified)
      mySp3dUnit.iSecondaryUnit = mySp3dUnit.CheckUnit(cmbSecondary.Text, mySp3dUnit.iSecondaryUnit, bUnitModified)
      mySp3dUnit.iTertiaryUnit = mySp3dUnit.CheckUnit(cmbTertiary.Text, mySp3dUnit.iTertiaryUnit, bUnitModified)
    End If

    Me.Hide()
  End Sub

  Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
    ' The unit combos change the caller's units at once, so Cancel puts them back.
    If mySp3dUnit IsNot Nothing Then
      mySp3dUnit.iPrimaryUnit = Sp3dUnitAtStart.iPrimaryUnit
      mySp3dUnit.iSecondaryUnit = Sp3dUnitAtStart.iSecondaryUnit
      mySp3dUnit.iTertiaryUnit = Sp3dUnitAtStart.iTertiaryUnit
      mySp3dUnit.iDecimalPlaces = Sp3dUnitAtStart.iDecimalPlaces
      ' Clearing the flag keeps a cancelled unit change from making Edit return 1.
      bUnitModified = False
    End If
    Me.Hide()
  End Sub

  ' Select file or directory
  Private Sub btnSelectFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectFile.Click

    Select Case lFileWrite
      Case FileSelect.AnyFile, FileSelect.ReadFile
        With OpenFileDialog1
          ' Everything after the first "|" becomes the filter, so "FILER|Text files|*.txt" yields
          ' "Text files|*.txt".
          .Filter = myOp.sCodelist.Substring(myOp.sCodelist.IndexOf("|") + 1)
          .FilterIndex = 1
          .Title = "Select File"

          ' The dialog starts in the folder of the value at entry, not of a file picked later in
          ' this session.
          If OriginalValue.Length > 0 Then
            .InitialDirectory = System.IO.Path.GetDirectoryName(OriginalValue)
            .FileName = System.IO.Path.GetFileName(OriginalValue)
          End If

          If lFileWrite = FileSelect.AnyFile Then
            ' When start my be writting a file then existing file may not
            ' selected
            .CheckFileExists = False
          End If

          If .ShowDialog() = DialogResult.OK Then txtFile.Text = .FileName
        End With

      Case FileSelect.WriteFile
        With SaveFileDialog1
          .Filter = myOp.sCodelist.Substring(myOp.sCodelist.IndexOf("|") + 1)
          .FilterIndex = 1
          If OriginalValue.Length > 0 Then
            .InitialDirectory = System.IO.Path.GetDirectoryName(OriginalValue)
            .FileName = System.IO.Path.GetFileName(OriginalValue)
          End If
          .Title = "Select File"
          If .ShowDialog() = DialogResult.OK Then txtFile.Text = .FileName
        End With

      Case FileSelect.Directory
        Dim oDir As New System.Windows.Forms.FolderBrowserDialog
        With oDir
          .RootFolder = System.Environment.SpecialFolder.Desktop
          .SelectedPath = OriginalValue
          ' "DIRECTORY|" is 10 characters, so a longer codelist carries a description. For
          ' example, "DIRECTORY|Pick output" shows "Pick output".
          If myOp.sCodelist.Length > 10 Then
            .Description = myOp.sCodelist.Substring(myOp.sCodelist.IndexOf("|") + 1)
          Else
            .Description = "Select Directory"
          End If

          If .ShowDialog() = DialogResult.OK Then txtFile.Text = .SelectedPath
        End With

      Case Else
        RaiseEvent Message("Internal Error: Invalid code for Enum FileSelect: {0}", lFileWrite)
    End Select

  End Sub

  Private Sub txtBox1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBox1.KeyDown
    If e.KeyCode = Keys.Enter Then
      ' Enter on txtBox1 == ClickOK
      EndWithOk()
    End If

  End Sub

  ''' <summary>
  ''' sValue is either a number, read as a bit mask, or member names joined by "+" and matched
  ''' case-insensitively. For "5" with A=1, B=2 and C=4, A and C are ticked.
  ''' </summary>
  Private Sub DisplayEnumWithCheckbox(ByVal sValue As String)
    CheckedListBox1.Items.Clear()

    'ein kompletter Wert oder mehrkomponentig?
    Dim lAll As Integer = -1
    Dim sFlags(0) As String
    If IsNumeric(sValue) Then
      lAll = CType(sValue, Integer)
    Else
      sFlags = Split(sValue, "+")
    End If

    Dim lIdx As Integer
    For Each fiField As FieldInfo In myOp.ExactType.GetFields()
      If fiField.IsLiteral Then
        ' The items are boxed enum values whose ToString gives the member name. EndWithOk relies
        ' on both CInt and ToString of these items.
        lIdx = CheckedListBox1.Items.Add(fiField.GetValue(Nothing))

        If lAll >= 0 Then
          ' Completer Wert
          Dim lValue As Integer = DirectCast(fiField.GetValue(Nothing), Integer)
          ' Any nonzero And result counts as True. A zero member never matches here and is ticked
          ' only when the whole value is 0.
          If lValue And lAll Then
            CheckedListBox1.SetItemChecked(lIdx, True)

          ElseIf lAll = 0 And lValue = 0 Then
            CheckedListBox1.SetItemChecked(lIdx, True)

          End If
        Else
          For i As Integer = 0 To sFlags.Length - 1
            If fiField.Name.ToLower = sFlags(i).ToLower Then
              CheckedListBox1.SetItemChecked(lIdx, True)
              Exit For
            End If
          Next
        End If
      End If

    Next

  End Sub

  ' convert various Units
  Private Sub SetupSp3dUnits(ByVal oSp3dUnit As frmParameter.Sp3dUnit)
    ' The unit group is placed 5 pixels below the text box, and the form grows to fit it.
    grpSp3dUnit.Visible = True
    grpSp3dUnit.Top = txtBox1.Top + txtBox1.Height + 5
    Me.Height = 250

    For Each s As String In mySp3dUnit.getValidUnits
      cmbPrimary.Items.Add(s)
      cmbSecondary.Items.Add(s)
      cmbTertiary.Items.Add(s)
    Next

    ' When this text matches an item, setting it can raise SelectedIndexChanged, which writes the
    ' combos back into mySp3dUnit.
    cmbPrimary.Text = oSp3dUnit.iPrimaryUnit.ToString
    cmbSecondary.Text = oSp3dUnit.iSecondaryUnit.ToString
    cmbTertiary.Text = oSp3dUnit.iTertiaryUnit.ToString
    txtDecimalPlaces.Text = oSp3dUnit.iDecimalPlaces
  End Sub

  Private Sub cmbPrimary_SelectedIndexChanged(ByVal sender As System.Object,
                                              ByVal e As System.EventArgs) Handles cmbPrimary.SelectedIndexChanged,
                                                    cmbSecondary.SelectedIndexChanged,
                                                    cmbTertiary.SelectedIndexChanged
    ' All three units are read again on any selection change. The value text is then reparsed and
    ' formatted again, so it shows the new units; if parsing fails, the text stays as it was.
    mySp3dUnit.iPrimaryUnit = mySp3dUnit.CheckUnit(cmbPrimary.Text, mySp3dUnit.iPrimaryUnit, bUnitModified)
    mySp3dUnit.iSecondaryUnit = mySp3dUnit.CheckUnit(cmbSecondary.Text, mySp3dUnit.iSecondaryUnit, bUnitModified)
    mySp3dUnit.iTertiaryUnit = mySp3dUnit.CheckUnit(cmbTertiary.Text, mySp3dUnit.iTertiaryUnit, bUnitModified)
    Try
      Dim dCurrentValue As Double = Ingr.SP3D.Common.Middle.Services.MiddleServiceProvider.UOMMgr.ParseUnit(mySp3dUnit.iSp3dType, txtBox1.Text)
      txtBox1.Text = myOp.FormatValue(dCurrentValue)
    Catch ex As Exception

    End Try
  End Sub

  ' Checks whether the char codes of the key pressed is numeric
  Private Sub txtDecimalPlaces_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDecimalPlaces.KeyPress
    ' Pasted text is not filtered here. EndWithOk's TryParse ignores text that is not a whole
    ' number.
    Select Case Asc(e.KeyChar)
      Case 48 To 57, 8, 32, 45 'Characters 0 - 9, Backspace, ' ' (space bar), '-' (negative)
        Exit Sub
      Case Else
        e.Handled = True
    End Select
  End Sub

  Private Sub txtDecimalPlaces_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDecimalPlaces.LostFocus
    Try
      ' Converting the text throws for "", "-" or a value beyond the range of Short, and the catch
      ' passes the error text to Message.
      Dim iChangeValue As Short = txtDecimalPlaces.Text
      If iChangeValue <> mySp3dUnit.iDecimalPlaces Then
        bUnitModified = True
        mySp3dUnit.iDecimalPlaces = iChangeValue
      End If
      ' The value is formatted again so that it shows the new number of decimal places.
      Dim dCurrentValue As Double = Ingr.SP3D.Common.Middle.Services.MiddleServiceProvider.UOMMgr.ParseUnit(mySp3dUnit.iSp3dType, txtBox1.Text)
      txtBox1.Text = myOp.FormatValue(dCurrentValue)
    Catch ex As Exception
      RaiseEvent Message(ex.Message, "")
    End Try
  End Sub

End Class
