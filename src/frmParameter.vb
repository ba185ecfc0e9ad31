Public Class frmParameter
    Private MyScparameter As ScParameter = Nothing
    ''' <summary>
    ''' Last column where a click on the colums header occured.
    ''' </summary>
    ''' <remarks></remarks>
    Private lastColumn As Integer = -1
    ''' <summary>
    ''' This class gets the "System Type" of an object. <br />
    ''' Basetypes are scanned until the known systemtypes are found that are also known by SP3D
    ''' </summary>
    ''' <param name="lT">Type to be analysed.</param>
    ''' <returns>System type of the object. <br />
    ''' Can be one of: <br />
    '''                 "System.Double"  ,
    '''                 "System.Int32"   ,
    '''                 "System.Int64"   ,
    '''                 "System.Boolean" ,
    '''                 "System.Drawing.Color" ,
    '''                 "System.DateTime" ,
    '''                 "System.String" ,
    '''                 "System.Text.StringBuilder" ,
    '''                 "Ingr.SP3D.Common.Middle.BusinessObject" ,
    '''                 "System.Nullable`1[System.Double]" ,
    '''                 "System.Enum"  ,
    '''     or "Nothing" for unknown system type.
    ''' </returns>
    ''' <remarks></remarks>
    Private Shared Function getSCType(ByVal lT As Type) As Type
        ' Walks up the base types until a supported type name matches. An enum matches through its
        ' base System.Enum. For example, a field of type DayOfWeek gives System.Enum. Reaching
        ' System.Object means the type is unsupported, and Nothing is returned.
        Do While lT.ToString <> "System.Object"
            Select Case lT.ToString
                Case "System.Double", "System.Int32", _
                     "System.Int64", "System.Boolean", _
                     "System.Drawing.Color", "System.DateTime", _
                     "System.String", "System.Text.StringBuilder", _
                     "Ingr.SP3D.Common.Middle.BusinessObject", "System.Nullable`1[System.Double]", _
                     "System.Enum"
                    Return lT
            End Select
            lT = lT.BaseType
        Loop
        Return Nothing
    End Function

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        MyScparameter.UpdateValuesFromForm()
        ' Hidden rather than closed, so the same form instance is shown again by the next Edit.
        Me.Hide()
    End Sub

    Private Sub btnEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        MyScparameter.EditActualRow(False)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Hide()
    End Sub

    Private Sub btnApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnApply.Click
        MyScparameter.UpdateValuesFromForm()
    End Sub

    Private Sub lstParams_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstParams.DoubleClick
        MyScparameter.EditActualRow(True)
    End Sub

    Private Sub ScParameter_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Closing is cancelled and the form is only hidden. The instance is reused by Edit and
        ' disposed in ScParameter.Dispose. Closing this way does not apply values, the same as
        ' Cancel.
        e.Cancel = True
        Me.Hide()
    End Sub

    Private Sub ScParameter_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "Parameters of " & MyScparameter.ProgramName
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        MyScparameter.SaveConfig()
    End Sub

    Private Sub btnRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRead.Click

        Dim sMsg As String = ""

        With OpenFileDialog1
            .Filter = "XML Files(*.xml)|*.xml|All Files(*.*)|*.*"
            .FilterIndex = 1
            .InitialDirectory = My.Application.Info.DirectoryPath
            .Title = "Select File with Parameters"

            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim sFilepath As String = .FileName

                ' ReadXMLFile writes straight into the parameter values. It returns 1 for a
                ' missing file and -1 for an error.
                If MyScparameter.ReadXMLFile(sMsg, sFilepath) <> 0 Then
                    System.Windows.Forms.MessageBox.Show(sMsg, MyScparameter.ProgramName, MessageBoxButtons.OK)
                End If
                ' Rebuilt even after a failed read, because entries before a failure may already
                ' be applied. This also drops list edits that were not yet applied.
                MyScparameter.SetupListView()
            End If
        End With
    End Sub

    Private Sub lstParams_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstParams.ColumnClick
        ' The sorter is always a ListViewItemComparer, because Edit installs one before the form
        ' is shown.
        Dim oComp As ListViewItemComparer = lstParams.ListViewItemSorter
        ' A second click on the same column reverses the direction. A new column gets a fresh
        ' ascending comparer, and assigning it sorts the list.
        If e.Column = lastColumn Then
            ' Reverse the current sort direction for this column.
            oComp.Ascending = Not (oComp.Ascending)
            lstParams.Sort()
        Else
            lastColumn = e.Column
            lstParams.ListViewItemSorter = New ListViewItemComparer(e.Column)
        End If
    End Sub

    Private Sub StatusStrip1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles StatusStrip1.MouseDoubleClick
        Dim sMsg As String = ""
        ' Handlers of StatusBarClick may fill sMsg. Other buttons leave it empty, which clears the
        ' label.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Me.MyScparameter.HandleMouseEvent(True, sMsg)
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            Me.MyScparameter.HandleMouseEvent(False, sMsg)
        End If
        ToolStripStatusLabel1.Text = sMsg
    End Sub

    ''' <summary>
    ''' Converts a string to an Enumeration value.
    ''' </summary>
    ''' <param name="sMsg">OUT/IN: If an error occurs this string gets the error message.<br />
    ''' IN: Already existing Error message</param>
    ''' <param name="sText">IN: String to be converted.<br />
    ''' This can be:
    ''' <ul>
    ''' <li>A nonnegative integer.</li>
    ''' <li>Enumeration value names (>= 0) separated by a '+' or ',' sign.</li>
    ''' </ul> 
    ''' </param>
    ''' <param name="Fields">IN: Array of Reflection-Fieldinfo of the enumeration.</param>
    ''' <returns>Resulting integer value of the enumeration.</returns>
    ''' <remarks>If an error occurs the string sMsg gets an Error message.</remarks>
    Public Shared Function TestEnum(ByRef sMsg As String, ByVal sText As String, ByVal Fields() As System.Reflection.FieldInfo) As Integer
        sText = sText.Trim
        ' Empty or blank text sets a message and gives 0.
        If sText.Length = 0 Then
            sMsg = "Invalid empty entry for enum"
            Return 0
        End If
        Dim sa As String()
        ' '+' takes precedence over ','. Text with neither becomes a single-element array. A
        ' purely numeric text is looked up as a name here, so callers test IsNumeric first.
        If sText.Contains("+") Then
            sa = sText.Split("+"c)
        ElseIf sText.Contains(",") Then
            sa = sText.Split(","c)
        Else
            sa = sText.Split("+"c)
        End If
        Dim iResult As Integer = 0
        Dim sMsgTmp As New System.Text.StringBuilder
        Dim sHere As String
        Dim olInfo As System.Reflection.FieldInfo
        For Each sHere In sa
            For Each olInfo In Fields
                If olInfo.IsLiteral Then
                    ' Names are matched case-insensitively and after trimming. Only literal fields
                    ' count, which skips the instance field that every enum type has.
                    If olInfo.Name.ToLower = sHere.ToLower.Trim Then
                        ' Values are added, not ORed. With A=1 and B=2, "A+B" gives 3, and a
                        ' duplicate such as "A+A" gives 2.
                        iResult = iResult + CInt(olInfo.GetValue(Nothing))
                        GoTo NextString
                    End If
                End If
            Next
            If sMsgTmp.Length > 0 Then
                sMsgTmp.Append(",")
            End If
            sMsgTmp.Append(sHere)
NextString:
        Next sHere
        ' sMsg is only written when an entry is unknown. A caller testing for errors must pass it
        ' in empty. The result is still the sum of the names that were recognised.
        If sMsgTmp.Length > 0 Then
            sMsg = "Invalid Enum Value: " & sMsgTmp.ToString()
        End If
        Return iResult
    End Function
    ''' <summary>
    ''' This class encapsulates the two different possibilities to define the same unit in SP3D.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Sp3dUnit
        Public iSp3dType As Ingr.SP3D.Common.Middle.Services.UnitType
        Public iPrimaryUnit As Ingr.SP3D.Common.Middle.Services.UnitName
        Public iSecondaryUnit As Ingr.SP3D.Common.Middle.Services.UnitName
        Public iTertiaryUnit As Ingr.SP3D.Common.Middle.Services.UnitName
        Public iDecimalPlaces As Short
        ''' <summary>
        ''' Constructs an instance with a specific UnitType.
        ''' Units are set to the invalid value.
        ''' </summary>
        ''' <param name="IT">IN: Unit type.</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal IT As Ingr.SP3D.Common.Middle.Services.UnitType)
            iSp3dType = IT
            ' -100 marks a unit as unset, and -1 decimal places likewise.
            iPrimaryUnit = -100
            iSecondaryUnit = -100
            iTertiaryUnit = -100
            iDecimalPlaces = -1
        End Sub
        ''' <summary>
        ''' Copy constructor.
        ''' </summary>
        ''' <param name="olP">IN: Class to be copied.</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal olP As Sp3dUnit)
            iSp3dType = olP.iSp3dType
            iPrimaryUnit = olP.iPrimaryUnit
            iSecondaryUnit = olP.iSecondaryUnit
            iTertiaryUnit = olP.iTertiaryUnit
            iDecimalPlaces = olP.iDecimalPlaces
        End Sub
        ''' <summary>
        ''' Returns a unit value without using a variable of the unit type.
        ''' </summary>
        ''' <param name="i">Index of version of the unit interface.<br />
        '''  0 =&gt; Value of the current entry.
        '''  1 =&gt; Value to set.
        '''  2 =&gt; Value of the current entry.
        '''  3 =&gt; Value of the current entry.
        ''' </param>
        ''' <value>IN: the string that represents the value.<br />
        ''' This string can represent a numerical value of the unit type, <br />
        ''' or a string that represents the unit name. 
        ''' </value>
        ''' <remarks></remarks>
        Default Public WriteOnly Property Enter(ByVal i As Integer) As String
            Set(ByVal value As String)
                Dim iOp As Ingr.SP3D.Common.Middle.Services.UnitType = 0
                ' Numeric text is cast directly. Otherwise the exact, case-sensitive literal name
                ' is looked up, and no match leaves 0.
                If IsNumeric(value) Then
                    iOp = CInt(value)
                Else
                    Dim oCS As Ingr.SP3D.Common.Middle.Services.UnitName
                    For Each oField As System.Reflection.FieldInfo In oCS.GetType.GetFields
                        If oField.IsLiteral Then
                            Dim sName As String = oField.Name
                            If sName = value Then
                                iOp = oField.GetValue(Nothing)
                            End If
                        End If
                    Next oField
                End If
                Select Case i
                    Case 1
                        iPrimaryUnit = iOp
                    Case 2
                        iSecondaryUnit = iOp
                    Case 3
                        iTertiaryUnit = iOp
                    ' Index 0 and any index other than 2 or 3 set the primary unit.
                    Case Else
                        iPrimaryUnit = iOp
                End Select
            End Set
        End Property
        ''' <summary>
        ''' Test if the unit, given by name, is matching the active unit.
        ''' </summary>
        ''' <param name="sNew">IN: Name of the unit to test.</param>
        ''' <param name="iUnitOld">IN: Active unit.</param>
        ''' <param name="bIsModified">IN/OUT: Flag if Old and New are different, it is set to true.</param>
        ''' <returns>Returns the new Unit if different from Old otherwise, the old value.</returns>
        ''' <remarks></remarks>
        Public Function CheckUnit(ByVal sNew As String, ByVal iUnitOld As Ingr.SP3D.Common.Middle.Services.UnitName, _
                                  ByRef bIsModified As Boolean) As Ingr.SP3D.Common.Middle.Services.UnitName
            ' The same name returns the old unit unchanged. An unknown name also returns it,
            ' without setting the flag.
            If sNew = iUnitOld.ToString Then Return iUnitOld
            Dim oCS As Ingr.SP3D.Common.Middle.Services.UnitName
            For Each oField As System.Reflection.FieldInfo In oCS.GetType.GetFields
                If oField.IsLiteral Then
                    Dim sName As String = oField.Name
                    If sName = sNew Then
                        Dim iOp As Ingr.SP3D.Common.Middle.Services.UnitName
                        iOp = oField.GetValue(Nothing)
                        ' The flag is only ever set to True, so the caller must start with False.
                        bIsModified = True
                        Return iOp
                    End If
                End If
            Next oField
            Return iUnitOld
        End Function
        ''' <summary>
        ''' Returns a collection of string values of all units for the given unit type. <br />
        ''' Primary key is the unit name. Unit values are not stored.
        ''' </summary>
        ''' <returns>Collection of unit names, as literals in Ingr.SP3D.Common.Middle.Services.UnitName .</returns>
        ''' <remarks></remarks>
        Public Function getValidUnits() As Collection
            Dim iOp As Ingr.SP3D.Common.Middle.Services.UnitType = iSp3dType
            ' The type name in upper case without underscores becomes the prefix. For example, a
            ' type named "Distance" gives "DISTANCE". The StartsWith test is case-sensitive, and
            ' "usedefault" in any case is always included.
            Dim sName As String = CType(iOp, Ingr.SP3D.Common.Middle.Services.UnitType).ToString.ToUpper.Replace("_", "")
            Dim colR As New Collection
            Dim oCS As Ingr.SP3D.Common.Middle.Services.UnitName
            For Each oField As System.Reflection.FieldInfo In oCS.GetType.GetFields
                If oField.IsLiteral Then
                    Dim sName1 As String = oField.Name
                    If sName1.Replace("_", "").StartsWith(sName) Or _
                            sName1.ToLower = "usedefault" Then
                        ' Only the names are added, without keys.
                        colR.Add(oField.Name)
                    End If
                End If
            Next oField
            Return colR
        End Function
    End Class

    ''' <summary>
    ''' Base class for all parameters.
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class lParameter
        ''' <summary>
        ''' Variable name of the parameter in its owner.<br />
        ''' Should be equal to the internal name, but can be different as the user can change it.
        ''' </summary>
        ''' <remarks></remarks>
        Public sInternal As String
        ''' <summary>
        ''' Publicly visible name of the variable.<br />
        ''' When defined in a "scInterface" the internal name matches.
        ''' </summary>
        Public Name As String
        ''' <summary>
        ''' A short comment about the variable. It shows in the listview.
        ''' </summary>
        ''' <remarks></remarks>
        Public Comment As String
        ''' <summary>
        ''' Default valiable. This value is used in comparison and also to initialize 
        ''' the parameter in the file.
        ''' </summary>
        Public Default_Value As Object
        ''' <summary>
        ''' Corresponding ListviewItem
        ''' </summary>
        ''' <remarks></remarks>
        Public oLVItem As ListViewItem
        ''' <summary>
        ''' State of the parameter visibility for different operations.
        ''' </summary>
        ''' <remarks></remarks>
        Public eActive As ParameterVisibility
        ''' <summary>
        ''' Optional, a name of a corresponding codelist.
        ''' </summary>
        ''' <remarks></remarks>
        Public sCodelist As String
        ''' <summary>
        ''' Temporary variable to mark if the parameter has been modified.<br />
        ''' This is used to create new parameters in a file.
        ''' </summary>
        ''' <remarks></remarks>
        Public bModifiedl As Boolean
        ''' <summary>
        ''' Reference to the object of the parameter.
        ''' </summary>
        ''' <remarks></remarks>
        Public oObject As Object
        ''' <summary>
        ''' Reference to the last known XMLNode.
        ''' </summary>
        ''' <remarks></remarks>
        Public oXmlnode As System.Xml.XmlNode
        ''' <summary>
        ''' Gets the type of the parameter
        ''' </summary>
        ''' <value>Type of parameter. If the type is not directly known by SP3D, the base type is used.<br />
        '''Cannot be set.
        ''' </value>
        ''' <returns>Type of the parameter</returns>
        ''' <remarks>The type can change when the value of the parameter is changed.<br />
        ''' This is the case for SP3D_UnitType and SP3D_UnitName, the type then becomes a double.</remarks>
        Public MustOverride ReadOnly Property Type() As Type
        ''' <summary>
        ''' Gives the exact type in that the variables is defined in its object.
        ''' </summary>
        ''' <value>Returns the exact type of the parameter.</value>
        ''' <returns>Type of the parameter.</returns>
        ''' <remarks>This value type can change when the value of the parameter is changed.<br />
        ''' For other types then enumerations this type should match the type.</remarks>
        Public MustOverride ReadOnly Property ExactType() As Type
        ''' <summary>
        ''' The text is a format string with up to three arguments. ScParameter forwards it only for
        ''' the parameter held in myLp.
        ''' </summary>
        Public Event Message(ByVal sText As String, ByVal p1 As String, ByVal p2 As String, ByVal p3 As String)
        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="sName">Name of the parameter</param>
        ''' <param name="loObject">Object of that the parameter belongs to.
        ''' </param>
        ''' <remarks></remarks>
        Public Sub New(ByVal sName As String, ByVal loObject As Object)
            Name = sName
            sInternal = sName
            eActive = ParameterVisibility.Always
            Comment = String.Empty
            bModifiedl = False
            oObject = loObject
            oXmlnode = Nothing
        End Sub
        ''' <summary>
        ''' Test if the string can be converted to the correct type and returns this value.
        ''' </summary>
        ''' <param name="sValue">IN: Value as string.</param>
        ''' <param name="sMsg">OUT/IN: If the conversion fails, it returns in the string an error message.<br />
        ''' IN: Already existing error message.
        ''' </param>
        ''' <param name="dValue">OUT: if Double valued, the converted value.</param>
        ''' <returns>Returns true if sValue can be converted to type. <br />
        ''' In this case the converted value is set in dValue, if Double valued.
        ''' </returns>
        ''' <remarks></remarks>
        Public Function TestValue(ByVal sValue As String, ByRef sMsg As String, ByRef dValue As Double) As Boolean
            ' Owners implementing scInterface validate everything themselves, and dValue is set
            ' only by them.
            If TypeOf Me.oObject Is scInterface Then
                Dim oi As scInterface = Me.oObject
                Return oi.TestValue(sInternal, sValue, sMsg, dValue)
            Else
                Select Case Me.Type.ToString
                    Case "System.Double"
                        Try
                            dValue = ScParameter.parCGetDouble(sValue)
                        Catch ex As Exception
                            sMsg = "Parameter " & Name & ": Invalid Double value: '" & sValue & "'" & vbCrLf & ex.Message
                            Return False
                        End Try
                    Case "System.Int32"
                        Dim iValue As Integer
                        Try
                            iValue = CInt(sValue)
                        Catch ex As Exception
                            sMsg = "Parameter " & Name & ": Invalid Number: '" & sValue & "'" & vbCrLf & ex.Message
                            Return False
                        End Try
                    Case "System.Int64"
                        Dim iValue As Int64
                        Try
                            iValue = CLng(sValue)
                        Catch ex As Exception
                            sMsg = "Parameter " & Name & ": Invalid Number: '" & sValue & "'" & vbCrLf & ex.Message
                            Return False
                        End Try
                    Case "System.Boolean"
                        Dim bValue As Boolean
                        Try
                            bValue = CBool(sValue)
                        Catch ex As Exception
                            sMsg = "Parameter " & Name & ": Invalid Boolean value: '" & sValue & "'" & vbCrLf & ex.Message
                            Return False
                        End Try
                    Case "System.Drawing.Color"
                        ' sMsg is reset here, so an earlier message is lost for colors.
                        sMsg = ""
                        GetColor(sValue, sMsg)
                        If sMsg.Length = 0 Then Return True
                        Return False
                    Case "System.DateTime"
                        Return IsDate(sValue)
                    Case "System.String"
                    ' String, StringBuilder and BusinessObject accept any text.
                    Case "System.Text.StringBuilder"
                    Case "Ingr.SP3D.Common.Middle.BusinessObject"
                    Case "System.Enum"
                        ' Numeric text is accepted without checking it against the enum's values.
                        If IsNumeric(sValue) Then Return True
                        TestEnum(sMsg, sValue, Me.ExactType.GetFields)
                        ' A non-empty sMsg passed in makes this return False even for valid names.
                        Return sMsg.Length = 0
                    Case Else
                        sMsg = "Parameter " & Me.Name & ": unknown type: " & Me.Type.ToString
                End Select
            End If
            Return True
        End Function
        ''' <summary>
        ''' This function does the necessary initialisations on the default value.
        ''' </summary>
        ''' <remarks>Also the value of the parameter is set to the default.</remarks>
        Public Sub CheckDefault()

            If TypeOf Me.oObject Is scInterface Then
                Dim oi As scInterface = Me.oObject
                ' The owner's hook runs first, so it can adjust Default_Value before the
                ' conversion below.
                oi.CheckDefault(sInternal, Me)
            End If

            If Me.Default_Value IsNot Nothing Then
                Try
                    Select Case Me.Type.ToString
                        Case "System.String"
                            If Not Me.Default_Value.GetType.ToString = "System.String" Then
                                Me.Default_Value = CStr(Me.Default_Value)
                            End If
                        Case "System.Int32"
                            If Not Me.Default_Value.GetType.ToString = "System.Int32" Then
                                Me.Default_Value = CInt(Me.Default_Value)
                            End If
                        Case "System.Int64"
                            If Not Me.Default_Value.GetType.ToString = "System.Int64" Then
                                Me.Default_Value = CLng(Me.Default_Value)
                            End If
                        Case "System.Double"
                            If Not Me.Default_Value.GetType.ToString = "System.Double" Then
                                Me.Default_Value = CDbl(Me.Default_Value)
                            End If
                        Case "System.Boolean"
                            If Not Me.Default_Value.GetType.ToString = "System.Boolean" Then
                                Me.Default_Value = CBool(Me.Default_Value)
                            End If
                        Case "System.Drawing.Color"
                            If Not Me.Default_Value.GetType.ToString = "System.Drawing.Color" Then
                                Dim sMsg = ""
                                Me.Default_Value = GetColor(CStr(Me.Default_Value), sMsg)
                                ' An unreadable color default becomes Blue.
                                If sMsg.Length > 0 Then Me.Default_Value = Drawing.Color.Blue
                            End If
                        Case "System.DateTime"
                            If Not IsDate(Me.Default_Value) Then
                                Me.Default_Value = Now()
                            End If
                        Case "System.Text.StringBuilder"
                            Me.Default_Value = New System.Text.StringBuilder(Me.Default_Value.ToString)
                        Case "Ingr.SP3D.Common.Middle.BusinessObject"
                            ' A BusinessObject default is always dropped.
                            Me.Default_Value = Nothing
                        Case "System.Enum"
                            If Me.Default_Value.GetType.IsEnum Then
                            ElseIf Me.Default_Value.GetType.ToString = "System.Int32" Then
                            ElseIf Me.Default_Value.GetType.ToString = "System.String" Then
                                Dim sHelp As String = CStr(Me.Default_Value)
                                Dim sMsg As String = ""
                                Dim iDef As Integer = TestEnum(sMsg, CStr(Me.Default_Value), Me.ExactType.GetFields)
                                If sMsg.Length > 0 Then
                                    Throw New Exception("Parameter " & Me.Name & ": " & sMsg)
                                End If
                            Else
                                Throw New Exception("Parameter " & Me.Name & ": unknown enum value: " & Me.Default_Value.ToString)
                            End If
                        Case Else
                            Throw New Exception("Parameter " & Me.Name & ": unknown type: " & Me.Type.ToString)
                    End Select
                Catch ex As Exception
                    ' Any conversion failure, including the specific enum messages thrown above,
                    ' is replaced by this generic message.
                    Throw New Exception("Parameter " & Me.Name & ": cannot convert default value to " & Me.Type.ToString)
                End Try
            End If
            If Me.Default_Value Is Nothing Then
                Select Case Me.Type.ToString
                    Case "System.Int32"
                        Me.Default_Value = 0
                    Case "System.Int64"
                        Me.Default_Value = CLng(0)
                    Case "System.String"
                        Me.Default_Value = ""
                    Case "System.Boolean"
                        Me.Default_Value = False
                    Case "System.Double"
                        Me.Default_Value = 0.0
                    Case "System.Drawing.Color"
                        Me.Default_Value = Drawing.Color.Blue
                    Case "System.DateTime"
                        Me.Default_Value = Now()
                    Case "System.Text.StringBuilder"
                    Case "Ingr.SP3D.Common.Middle.BusinessObject"
                    Case "System.Enum"
                        ' Uses the first literal field that GetFields returns.
                        For Each oField As System.Reflection.FieldInfo In Me.ExactType.GetFields
                            If oField.IsLiteral Then
                                Me.Default_Value = oField.GetValue(Nothing)
                                Exit For
                            End If
                        Next oField
                    Case Else
                        Throw New Exception("Parameter " & Me.Name & ": Invalid type: " & Me.Type.ToString)
                End Select
                ' Value is only assigned here, when there was no default. An existing default is
                ' converted, but it is not written to the value by this method.
                Me.Value = Me.Default_Value
            End If
        End Sub
        ''' <summary>
        ''' Test if the value of the parameter can be read.
        ''' </summary>
        ''' <value></value>
        ''' <returns>true if read is possible</returns>
        ''' <remarks></remarks>
        Public Overridable ReadOnly Property CanRead As Boolean
            Get
                Return True
            End Get
        End Property
        ''' <summary>
        ''' Test if the value of the parameter can be read.
        ''' </summary>
        ''' <value></value>
        ''' <returns>true if write is possible</returns>
        ''' <remarks></remarks>
        Public Overridable ReadOnly Property CanWrite As Boolean
            Get
                Return True
            End Get
        End Property
        ''' <summary>
        ''' Returns a display string for a object value.
        ''' </summary>
        ''' <param name="oValue">IN: object to display.</param>
        ''' <returns>String that represents the value.</returns>
        ''' <remarks></remarks>
        Public Function FormatValue(ByVal oValue As Object) As String
            If TypeOf Me.oObject Is scInterface Then
                Dim oi As scInterface = Me.oObject
                Return oi.FormatValue(sInternal, oValue)
            End If
            Select Case Me.Type.ToString
                Case "System.String"
                    Return CStr(oValue)
                Case "System.Drawing.Color"
                    Dim sValue As String = CStr(oValue.Name)
                    ' Color.Name of an unnamed opaque color is its ARGB hex, for example
                    ' "ffff0000", which gets a '#' prefix here. The value must have at least two
                    ' characters.
                    If sValue.Substring(1, 1) = "f" Then
                        sValue = "#" & sValue
                    End If
                    Return sValue
                Case "System.DateTime"
                    Dim dValue As Date = CDate(oValue)
                    Return dValue.ToString
                Case "System.Text.StringBuilder"
                    If oValue Is Nothing Then
                        Return ""
                    Else
                        Return oValue.ToString
                    End If
                Case "Ingr.SP3D.Common.Middle.BusinessObject"
                    If oValue Is Nothing Then
                        Return ""
                    Else
                        Dim oBo As Ingr.SP3D.Common.Middle.BusinessObject = oValue
                        Return oBo.ObjectID
                    End If
                Case "System.Enum"
                    Dim sValue As String = oValue.ToString
                    Dim sm As New System.Text.StringBuilder
                    If IsNumeric(sValue) Then
                        ' With the codelist "*checkbox", the number is split into literal names
                        ' joined by '+', which TestEnum reads back. For example, with A=1, B=2 and
                        ' C=4, the value 5 gives "A+C". Any literal sharing at least one bit is
                        ' listed, and 0 lists only the zero-valued literals.
                        If sCodelist IsNot Nothing AndAlso sCodelist.ToLower = "*checkbox" Then
                            Dim iValue As Integer = CInt(sValue)
                            For Each oField As System.Reflection.FieldInfo In Me.ExactType.GetFields
                                If oField.IsLiteral Then
                                    Dim iTest As Integer = CInt(oField.GetValue(Nothing))
                                    If (iTest And iValue) <> 0 Or (iValue = 0 And iTest = 0) Then
                                        If sm.Length > 0 Then sm.Append("+")
                                        sm.Append(oField.Name)
                                    End If
                                End If
                            Next oField
                            Return sm.ToString
                        Else
                            ' ToString of an enum value gives its name. A numeric text only
                            ' appears here for integers or for combinations without a name.
                            Return sValue
                        End If
                    Else
                        Return sValue
                    End If
                Case "System.Double"
                    ' Invariant culture gives "1.5" regardless of locale, matching parCGetDouble
                    ' when the text is read back.
                    Return String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0}", oValue)
                Case Else
                    Try
                        Return CStr(oValue)
                    Catch ex As Exception
                        ' The error is reported through the Message event, and the function falls
                        ' through to return an empty string.
                        RaiseEvent Message("Parameter {0}: Cannot convert to string,", Me.Name, "", "")
                    End Try
            End Select
            Return String.Empty
        End Function
        ''' <summary>
        ''' Gets or sets the value as a string.
        ''' </summary>
        ''' <value>IN: value as string.</value>
        ''' <remarks></remarks>
        Public Property ValueString() As String
            Get
                Dim oValue As Object = Me.Value
                Return Me.FormatValue(oValue)
            End Get
            Set(ByVal value As String)
                ' Owners implementing scInterface take the text unchanged. No type handling is
                ' done here.
                If TypeOf Me.oObject Is scInterface Then
                    Dim oi As scInterface = Me.oObject
                    oi.ValueString(sInternal) = value
                    Return
                End If
                Try
                    Select Case Me.Type.ToString
                        Case "System.Double"
                            Try
                                Dim dValue As Double = ScParameter.parCGetDouble(value)
                                Me.Value = dValue
                            Catch ex As Exception
                                RaiseEvent Message("Parameter {0}: Invalid Double value: '{1}'", Me.Name, value, "")
                                Return
                            End Try
                        Case "System.Int32"
                            Try
                                Me.Value = CInt(value)
                            Catch ex As Exception
                                RaiseEvent Message("Parameter {0}: cannot set value: '{1}': {2}", Me.Name, value, ex.Message)
                            End Try
                        Case "System.Int64"
                            Try
                                Me.Value = CLng(value)
                            Catch ex As Exception
                                RaiseEvent Message("Parameter {0}: cannot set value: '{1}': {2}", Me.Name, value, ex.Message)
                            End Try
                        Case "System.Boolean"
                            Dim bValue As Boolean
                            Try
                                bValue = CBool(value)
                                Me.Value = bValue
                            Catch ex As Exception
                                RaiseEvent Message("Parameter {0}: Invalid Boolean value: '{1}'", Me.Name, value, "")
                                Return
                            End Try
                        Case "System.Drawing.Color"
                            Dim sMsg = ""
                            Dim dValue As Drawing.Color = GetColor(value, sMsg)
                            If sMsg.Length > 0 Then
                                RaiseEvent Message(sMsg, "", "", "")
                            End If
                            ' The value is set even after a parse error, to the fallback color
                            ' Red.
                            Me.Value = dValue
                        Case "System.DateTime"
                            ' An invalid date is reported and replaced by the current time.
                            If Not IsDate(value) Then
                                RaiseEvent Message("Not a date: {0}.", value, "", "")
                                Me.Value = Now()
                            Else
                                Me.Value = CDate(value)
                            End If
                        Case "System.String"
                            Me.Value = value
                        Case "System.Text.StringBuilder"
                            Me.Value = New System.Text.StringBuilder(value)
                        Case "Ingr.SP3D.Common.Middle.BusinessObject"
                            ' Empty text clears the reference without any lookup.
                            If value Is Nothing OrElse value.Length = 0 Then
                                Me.Value = Nothing
                            Else
                                Dim sMsg = ""
                                Me.Value = ScParameter.GetObjectByGuid(value, sMsg)
                                If sMsg.Length > 0 Then
                                    RaiseEvent Message("Parameter {0}: Cannot retrieve Businessobject {1}: {2}", Me.Name, value, sMsg)
                                End If
                            End If
                        Case "System.Enum"
                            Try
                                If IsNumeric(value) Then
                                    Me.Value = CInt(value)
                                Else
                                    Dim sMsg = ""
                                    Me.Value = TestEnum(sMsg, CStr(value), Me.ExactType.GetFields)
                                    If sMsg.Length > 0 Then
                                        RaiseEvent Message("Parameter {0}: {1}", Me.Name, sMsg, "")
                                    End If
                                End If
                            Catch ex As Exception
                                RaiseEvent Message("Parameter {0}: Invalid Enum value: '{1}'", Me.Name, value, "")
                                Return
                            End Try
                        Case Else
                            RaiseEvent Message("Parameter {0}: Cannot set value.", Me.Name, "", "")
                            Return
                    End Select
                Catch ex As Exception
                    RaiseEvent Message("Parameter {0}: {1}.", Me.Name, ex.Message, "")
                    Return
                End Try
            End Set
        End Property
        ''' <summary>
        ''' The value of the parameter.
        ''' </summary>
        ''' <value>A valid value should have the corresponding type, as given by <see cref="Type" /> .</value>
        ''' <returns>Actual Value</returns>
        ''' <remarks></remarks>
        Public MustOverride Property Value As Object
        ''' <summary>
        ''' Returns a color from a string.
        ''' </summary>
        ''' <param name="sValue">IN: Value of color</param>
        ''' <param name="sMsg">OUT/IN: Error message.<br />
        ''' IN: Already existing erromessage.
        ''' </param>
        ''' <returns>Color value</returns>
        ''' <remarks></remarks>
        Private Shared Function GetColor(ByVal sValue As String, ByRef sMsg As String) As Color
            Try
                Dim oVal(2) As Integer
                ' Accepts "r,g,b", "#hex" or a color name. Missing components are padded, and
                ' parts that are not numbers become 0. For example, "255,128" gives (255,128,0). A
                ' component over 255 makes FromArgb throw, and the result is Red.
                If InStr(sValue, ",") > 0 Then
                    Dim sa() As String = Split(sValue, ",")
                    ReDim Preserve sa(2)
                    For i As Integer = 0 To 2
                        Try
                            oVal(i) = CInt(sa(i))
                        Catch ex As Exception
                            oVal(i) = 0
                        End Try
                    Next
                    Return Color.FromArgb(oVal(0), oVal(1), oVal(2))
                ElseIf sValue.Substring(0, 1) = "#" Then
                    Return System.Drawing.ColorTranslator.FromHtml(sValue)
                Else
                    ' Color.FromName does not throw for unknown names, so no message is produced
                    ' for them.
                    Return Color.FromName(sValue)
                End If
            Catch ex As Exception
                sMsg = "Invalid color name: " & sValue
            End Try
            Return Color.Red
        End Function

    End Class
    ''' <summary>
    ''' Class for parameters created from a "Fields" of an enclosed class.<br />
    ''' Use the routine: "Public Sub AddParameter(...)" to add a parameter.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class lParameterField
        Inherits frmParameter.lParameter
        Private Finfo As System.Reflection.FieldInfo
        ''' <summary>
        ''' System type of the parameter.<br />
        ''' e.g. if enumeration type of the type is "System.Enum"
        ''' </summary>
        ''' <remarks></remarks>
        Private FSystemType As Type
        ''' <summary>
        ''' Typical constructor for a field `parameter`.
        ''' </summary>
        ''' <param name="sName">Name used in the listview.</param>
        ''' <param name="fI">Fieldinfo of the fielddescriptor of the parameter.</param>
        ''' <param name="loObject">Object of that the parameter is a variable.</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal sName As String, ByVal fI As System.Reflection.FieldInfo, ByVal loObject As Object)
            MyBase.New(sName, loObject)
            ' Nothing when the field type is unsupported. Add rejects such fields unless the owner
            ' implements scInterface.
            FSystemType = getSCType(fI.FieldType)
            Finfo = fI
        End Sub
        ''' <summary>
        ''' Gets the type of the parameter
        ''' </summary>
        ''' <value>Type of parameter. If the type is not directly known by SP3D, the base type is used.<br />
        ''' Cannot be set.
        ''' </value>
        ''' <returns>Type of the parameter</returns>
        ''' <remarks>The type can change when the value of the parameter is changed.<br />
        ''' This is the case for SP3D_UnitType and SP3D_UnitName, the type then becomes a double.</remarks>
        Public Overrides ReadOnly Property Type() As Type
            Get
                Return FSystemType
            End Get
        End Property
        ''' <summary>
        ''' Gives the exact type in that the variables is defined in its object.
        ''' </summary>
        ''' <value>Returns the exact type of the parameter.</value>
        ''' <returns>Type of the parameter.</returns>
        ''' <remarks>This value type can change when the value of the parameter is changed.<br />
        ''' For other types then enumerations this type should match the type.</remarks>
        Public Overrides ReadOnly Property ExactType() As Type
            Get
                Return Finfo.FieldType
            End Get
        End Property
        ''' <summary>
        ''' The value of the parameter.
        ''' </summary>
        ''' <value>A valid value should have the corresponding type, as given by <see cref="Type" /> .</value>
        ''' <returns>Actual Value</returns>
        ''' <remarks></remarks>
        Public Overrides Property Value() As Object
            Get
                ' oObject must be an instance of the declaring type.
                Return Finfo.GetValue(oObject)
            End Get
            Set(ByVal Value As Object)
                Finfo.SetValue(oObject, Value)
            End Set
        End Property

    End Class
    ''' <summary>
    ''' Class for parameters created from a "Property" of an enclosed class.<br />
    ''' Use the routine: "Public Sub AddParameter(...)" to add a parameter from a field of the object.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class lParameterProperty
        Inherits frmParameter.lParameter
        Private Pinfo As System.Reflection.PropertyInfo
        ''' <summary>
        ''' System type of the parameter.<br />
        ''' e.g. if enumeration type of the type is "System.Enum"
        ''' </summary>
        ''' <remarks></remarks>
        Private FSystemType As Type
        ''' <summary>
        ''' index for parameterized properties.
        ''' </summary>
        ''' <remarks></remarks>
        Public Parameters As Object()
        Public Sub New(ByVal sName As String, ByVal pI As System.Reflection.PropertyInfo, ByVal loObject As Object, Optional ByVal lParam As Object = Nothing)
            MyBase.New(sName, loObject)
            FSystemType = getSCType(pI.PropertyType)
            Pinfo = pI
            Parameters = lParam
        End Sub
        ''' <summary>
        ''' Gets the type of the parameter
        ''' </summary>
        ''' <value>Type of parameter. If the type is not directly known by SP3D, the base type is used.<br />
        ''' Cannot be set.
        ''' </value>
        ''' <returns>Type of the parameter</returns>
        ''' <remarks>The type can change when the value of the parameter is changed.<br />
        ''' This is the case for SP3D_UnitType and SP3D_UnitName, the type then becomes a double.</remarks>
        Public Overrides ReadOnly Property Type() As Type
            Get
                Return FSystemType
            End Get
        End Property
        ''' <summary>
        ''' Gives the exact type in that the variables is defined in its object.
        ''' </summary>
        ''' <value>Returns the exact type of the parameter.</value>
        ''' <returns>Type of the parameter.</returns>
        ''' <remarks>This value type can change when the value of the parameter is changed.<br />
        ''' For other types then enumerations this type should match the type.</remarks>
        Public Overrides ReadOnly Property ExactType() As Type
            Get
                Return Pinfo.PropertyType
            End Get
        End Property
        ''' <summary>
        ''' The value of the parameter.
        ''' </summary>
        ''' <value>A valid value should have the corresponding type, as given by <see cref="Type" /> . </value>
        ''' <returns>Actual Value</returns>
        ''' <remarks></remarks>
        Public Overrides Property Value() As Object
            Get
                ' A write-only property reads as Nothing.
                If Pinfo.CanRead Then
                    Return Pinfo.GetValue(oObject, Parameters)
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal Value As Object)
                ' Writing a read-only property is silently ignored.
                If Pinfo.CanWrite Then
                    Pinfo.SetValue(oObject, Value, Parameters)
                End If
            End Set
        End Property
        ''' <summary>
        ''' Test if the value of the parameter can be read.
        ''' </summary>
        ''' <value></value>
        ''' <returns>true if read is possible</returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property CanRead As Boolean
            Get
                Return Pinfo.CanRead
            End Get
        End Property
        ''' <summary>
        ''' Test if the value of the parameter can be read.
        ''' </summary>
        ''' <value></value>
        ''' <returns>true if write is possible</returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property CanWrite As Boolean
            Get
                Return Pinfo.CanWrite
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Class for parameters created without a backing variable and existing without any external reference.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class lParameterTransient
        Inherits frmParameter.lParameter
        ''' <summary>
        ''' Value of the parameter.
        ''' </summary>
        ''' <remarks></remarks>
        Public mActualValue As Object = ""

        ''' <summary>
        ''' A typical constructor for an UnBound parameter.
        ''' </summary>
        ''' <param name="sName">Name to be displayed in the listview.</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal sName As String)
            MyBase.New(sName, Nothing)
        End Sub
        ''' <summary>
        ''' Gets the type of the parameter
        ''' </summary>
        ''' <value>Type of parameter. If the type is not directly known by SP3D, the base type is used.<br />
        ''' Cannot be set.
        ''' </value>
        ''' <returns>Type of the parameter</returns>
        ''' <remarks>The type can change when the value of the parameter is changed.<br />
        ''' This is the case for SP3D_UnitType and SP3D_UnitName, the type then becomes a double.</remarks>
        Public Overrides ReadOnly Property Type() As System.Type
            Get
                ' Type and ExactType follow the runtime type of the stored value. It starts as "",
                ' a String, so the value must never be set to Nothing.
                Return mActualValue.GetType()
            End Get
        End Property
        ''' <summary>
        ''' Gives the exact type in that the variables is defined in its object.
        ''' </summary>
        ''' <value>Returns the exact type of the parameter.</value>
        ''' <returns>Type of the parameter.</returns>
        ''' <remarks>This value type can change when the value of the parameter is changed.<br />
        ''' For other types then enumerations this type should match the type.</remarks>
        Public Overrides ReadOnly Property ExactType() As System.Type
            Get
                Return mActualValue.GetType()
            End Get
        End Property
        ''' <summary>
        ''' The value of the parameter.
        ''' </summary>
        ''' <value>A valid value should have the corresponding type, as given by <see cref="Type" /> .</value>
        ''' <returns>Actual Value</returns>
        ''' <remarks></remarks>
        Public Overrides Property Value() As Object
            Get
                Return Me.mActualValue
            End Get
            Set(ByVal Value As Object)
                Me.mActualValue = Value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Stores parameters for the parameter system.
    ''' </summary>
    ''' <remarks>An Instance of this class is used by the parameter system.</remarks>
    Public Class scParAttribute

        Inherits Attribute

        ''' <summary>
        ''' The attribute marks public fields or properties for Setup and AddObject. An empty Name
        ''' keeps the member name, and Sp3dType is passed on as the owner's tag.
        ''' </summary>
        Public Sub New(ByVal sDesc As String)
            m_Description = sDesc
            Name = ""
            Me.Sp3dType = Nothing
            Me.Codelist = ""
            Me.[Default] = Nothing
        End Sub

        Public ReadOnly Property Description() As String
            Get
                Return Me.m_Description
            End Get
        End Property

        Private m_Description As String
        Public Name As String
        Public Sp3dType As Object
        Public Codelist As String
        Public [Default] As Object

    End Class
    ''' <summary>
    ''' Class for the parameter system.<br />
    ''' This class caches a copy of the afore defined configurable parameter with their values as currently in their class.<br />
    ''' To use it, define in an object:
    ''' <code>
    ''' Sub InitScPar()<br />
    '''         oSCP = New lParameter(Me.GetType.Name, Me) ' provide someway to program name<br />
    '''          oSCP.ProgramName = "MyProgramName"<br />
    '''         <list type="bullet">
    '''             <listheader>
    '''                 <description>Add all wanted parameter with one of the following lines:</description>
    '''             </listheader>
    '''             <item>
    '''                 oSCP.AddParameter("snBe", Nothing, "Numerical Variable", "Beispiel 1 totally disabled!", Active:=ParameterVisibility.Always) _<br />
    '''                 <description>This is adding the field snBe of this class to the parameter system. This field has to be public.</description>
    '''             </item>
    '''             <item>
    '''                 oSCP.AddProperty("snProp", Nothing, "Integer Property with Parameter(s)", "Class property read/write name INTTEST") _<br />
    '''                 <description>This is adding the property snProp of this class to the parameter system. This property has to be public.</description>
    '''             </item>
    '''             <item>
    '''                 oSCP.AddTransient("Transient Variable", "scTransientTest") _<br />
    '''                 <description>This adds another variable that is not part of the object. This variable is automaticly backed up in the session area or file. This is a standard object, it has nothing to do with parameters!</description>
    '''             </item>
    '''         </list>
    '''         ' All this object talks to the "real world"<br />
    '''         ' read from previous stored values<br />
    '''         oSCP.ReadSession(sMsg)             ' From session area<br />
    '''         oSCP.ReadEnvironment(sMsg)         ' From environment variables<br />
    '''         oSCP.ReadXMLFile(sMsg, "filename") ' Reads parameters from a XML file<br />
    '''         <list type="bullet">
    '''             <listheader>
    '''                 <description>Check the value by using <br />
    '''                     oSCP.TestValue(value as string, sMsg as string,  dvalueNumeric as double)<br />
    '''                     returns true if ok, if not sMsg contains error message and dValueNumeric the converted  value.
    '''                 </description>
    '''             </listheader>
    '''             <item> oSCP("snBe") = 33 </item>
    ''' <item>           oSCP.snProp = 12</item>
    ''' <item>           oSCP.set_Value("scTransientTest") = "Beta";</item>
    '''         </list>
    ''' 
    '''     Ende Sub
    ''' </code>
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ScParameter
        Implements IDisposable

        Private MyForm As frmParameter = Nothing
        Private WithEvents myLp As lParameter
        Private WithEvents ofrmPEdit As frmParamsEdit2

        ''' <summary>
        ''' Keys are display names, lower case when NamesCaseInsensitive is set. Internal member
        ''' names are kept in sInternal.
        ''' </summary>
        Private ParDic As New Dictionary(Of String, lParameter)
        Dim NamesCaseInsensitive As Boolean
        ''' <summary>
        ''' This event is triggered with the plain message text for error messaging.
        ''' </summary>
        ''' <param name="sText">The plain error message text.</param>
        ''' <remarks>This was implemented to use the modeless display of a message box instead of the modal message-function.
        ''' Modal causes problem in connection SharpDevelop from that call. In such a case it is better to check here if not already a message display is running.
        ''' This is not done here!</remarks>
        Public Event MessageEv(ByVal sText As String)
        ''' <summary>
        ''' This method is called to handle messages. It adds it to a stringbuilder, which allows to access the message
        ''' from that object!
        ''' </summary>
        Public Messages As New System.Text.StringBuilder
        ''' <summary>
        ''' Every message is kept in Messages as well as raised, so it can be read later without an
        ''' event handler.
        ''' </summary>
        Public Sub Message(ByVal sIn As String, ByVal ParamArray pps() As String)
            Dim sMsg As String = Translate(sIn, pps)
            Messages.AppendLine(sMsg)
            RaiseEvent MessageEv(sMsg)
        End Sub
        Public Sub HandleMouseEvent(ByVal bLeft As Boolean, ByRef sMsg As String)
            RaiseEvent StatusBarClick(bLeft, sMsg)
        End Sub
        Public Event StatusBarClick(ByVal bLeft As Boolean, ByRef sMsg As String)
        Private Function Translate(ByVal sIn As String, ByVal ParamArray pps() As String) As String
            Dim sOut As String = Nothing
            Dim p1 As String = ""
            Dim p2 As String = ""
            Dim p3 As String = ""
            If pps.Length > 0 Then
                p1 = CStr(pps(0))
                If pps.Length > 1 Then
                    p2 = CStr(pps(1))
                    If pps.Length > 2 Then
                        p3 = CStr(pps(2))
                        ' This nested call has no parameters, so it cannot recurse again.
                        If pps.Length > 3 Then
                            Message("Internal Error: More then 3 parameters for Translate.")
                        End If
                    End If
                End If
            End If

            ' Handlers may supply a translated text through sout. Only the first three parameters
            ' are passed to them.
            RaiseEvent TranslateEV(sIn, sOut, p1, p2, p3)
            If sOut Is Nothing Then
                ' String.Format is applied only when parameters are given. Without them, braces in
                ' the text, such as those in exception texts, pass through unchanged.
                If pps.Length > 0 Then
                    sOut = String.Format(sIn, pps)
                Else
                    sOut = sIn
                End If
            End If
            Return sOut
        End Function
        Public Event TranslateEV(ByVal sin As String, ByRef sout As String, ByVal p1 As String, ByVal p2 As String, ByVal p3 As String)
        Private Enum TypeOfPar
            T_Property
            T_Field
            T_Transient
        End Enum
        ''' <summary>
        ''' This is also the default session key and the prefix of the old per-parameter session
        ''' keys. Modules with the same program name therefore share one storage area.
        ''' </summary>
        Private mProgramName As String = My.Application.Info.ProductName

        ''' <summary>
        ''' Constructor for a parameter object with NamesCaseInsensitive=true.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            Setup(True)
        End Sub
        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <param name="bCaseInsensitive">IN: Flag if the parameter names are case insensitive.</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal bCaseInsensitive As Boolean)
            Setup(bCaseInsensitive)
        End Sub
        ''' <summary>
        ''' Sets up the initial content of the objects parameter data.
        ''' </summary>
        ''' <param name="bCaseInsensitive">IN: Sets the case NamesCaseInsensitive flag, <br />
        ''' at True, parameter names are not case sensetive.
        ''' </param>
        ''' <remarks></remarks>
        Private Sub Setup(ByVal bCaseInsensitive As Boolean)
            NamesCaseInsensitive = bCaseInsensitive
            ' Reflects over the public fields of the runtime type, so a class that inherits
            ' ScParameter turns each supported public field into a parameter of its own, with Me
            ' as the owner object. ScParameter's own public field "Messages" is a StringBuilder,
            ' which getSCType accepts, so it is registered here too.
            Dim oiA As System.Reflection.FieldInfo() = Me.GetType().GetFields
            For Each oTrans As System.Reflection.FieldInfo In oiA
                Dim sName As String = oTrans.Name
                Dim sn As String
                If NamesCaseInsensitive Then
                    sn = sName.ToLower
                Else
                    sn = sName
                End If

                Dim bType As Type
                bType = getSCType(oTrans.FieldType)

                Dim stTmp As String = oTrans.FieldType.ToString
                If bType Is Nothing Then
                    Me.Message("Parameter {0} ignored: Cannot handle Objects of type: {1}.", sName, oTrans.FieldType.ToString)
                Else
                    Dim oVal As lParameterField = New lParameterField(sName, oTrans, Me)
                    Dim oParAttr As scParAttribute() = CType(oTrans.GetCustomAttributes(GetType(scParAttribute), False), scParAttribute())
                    If oParAttr.Length > 0 Then
                        Dim oPa As scParAttribute = oParAttr(0)
                        oVal.Comment = oPa.Description
                        If TypeOf oVal.oObject Is scInterface Then
                            Dim oi As scInterface = oVal.oObject
                            oi.Tag(sName) = oPa.Sp3dType
                        End If
                        oVal.sCodelist = oPa.Codelist
                        If oPa.[Default] IsNot Nothing Then
                            oVal.Default_Value = oPa.[Default]
                        End If
                        ' A Name in the attribute replaces the key, while sInternal keeps the
                        ' field name.
                        If oPa.Name.Length > 0 Then
                            oVal.Name = oPa.Name
                            If NamesCaseInsensitive Then
                                sn = oVal.Name.ToLower
                            Else
                                sn = oVal.Name
                            End If
                        End If
                    End If
                    Dim olPar As lParameterField = Nothing
                    ' For a duplicate name the later field wins, with a message.
                    If ParDic.TryGetValue(sn, olPar) Then
                        Me.Message("Duplicate parameter name: {0}.", sn)
                        ParDic.Remove(sn)
                    End If
                    ParDic.Add(sn, oVal)
                End If
            Next
            ' Hides the "Messages" field picked up by the loop above. InVisible sets every flag
            ' bit, so it is left out of the list, the session, the files and the environment.
            Me.Active("Messages") = ParameterVisibility.InVisible
        End Sub
        ''' <summary>
        ''' Sets the current value as Default value for the given parameter.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub SetDefaults()
            For Each oLP As lParameter In ParDic.Values
                myLp = oLP
                ' The current member values become the defaults.
                oLP.Default_Value = oLP.Value
                Try
                    oLP.CheckDefault()

                Catch ex As Exception
                    Message("Parameter {0}: {1}", oLP.Name, ex.Message)
                End Try
            Next
        End Sub

        Public Function AddComment(ByVal sInternalName As String, ByVal sComment As String, Optional ByVal sName As String = Nothing, _
                                                  Optional ByVal ExtraTag As Object = Nothing, _
                                                  Optional ByVal sCodeList As String = "", Optional ByVal oDefault As Object = Nothing) As lParameter
            Dim sn As String
            If NamesCaseInsensitive Then
                sn = sInternalName.ToLower
            Else
                sn = sInternalName
            End If

            Dim oPar As lParameter = Nothing
            Dim oParOld As lParameter = Nothing

            If ParDic.TryGetValue(sn, oPar) Then
                myLp = oPar
                oPar.Comment = sComment
                If ExtraTag IsNot Nothing Then
                    If TypeOf oPar.oObject Is scInterface Then
                        Dim oi As scInterface = oPar.oObject
                        oi.Tag(oPar.sInternal) = ExtraTag
                    End If
                End If
                oPar.sCodelist = sCodeList
                If oDefault IsNot Nothing Then
                    oPar.Default_Value = oDefault
                    Try
                        oPar.CheckDefault()
                        oPar.Value = oPar.Default_Value
                    Catch ex As Exception
                        Message("Parameter {0}: {1}", sInternalName, ex.Message)
                    End Try
                End If
                ' A rename happens only when the new name differs other than by case. An entry
                ' already using the new key is replaced.
                If sName IsNot Nothing AndAlso sName.ToLower <> sInternalName.ToLower AndAlso sName.Length > 0 Then
                    oPar.Name = sName
                    If NamesCaseInsensitive Then
                        sn = sName.ToLower
                    Else
                        sn = sName
                    End If

                    If ParDic.TryGetValue(sn, oParOld) Then
                        Message("Parameter name for {0} changed to: {1}", oParOld.sInternal, oPar.sInternal)

                        ParDic(sn) = oPar
                    Else

                        ParDic.Add(sn, oPar)
                    End If
                    ParDic.Remove(If(NamesCaseInsensitive, sInternalName.ToLower, sInternalName))
                End If
                Return oPar
            Else
                Me.Message("The following parameter name is unknown: {0}", sInternalName)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Adds a parameter to the object.
        ''' </summary>
        ''' <param name="bField">IN: Field, property or transient variable?</param>
        ''' <param name="sInternalName">IN: Name of the variable of the field, property or variable in the object.</param>
        ''' <param name="oObject">IN: oObject of that the variable belongs, for Bound variables.<br />
        ''' For Transient variables, this has to be Nothing.</param>
        ''' <param name="sComment">IN: Comment, text that is always displayed.</param>
        ''' <param name="sName">IN: Name. Name to be displayed for this parameter.<br />
        ''' For Transient variables, this MUST be given.
        ''' </param>
        ''' <param name="ExtraTag">IN: obsolete.</param>
        ''' <param name="sCodeList">IN: Name of a codelist, only used for enumerations.</param>
        ''' <param name="oDefault">IN: Default value of the parameter.</param>
        ''' <param name="lParam">in: array of parameters for ParameterizedProperties.</param>
        ''' <returns>The parameter item</returns>
        ''' <remarks>The name must be unique.</remarks>
        Private Function Add(ByVal bField As TypeOfPar, ByVal sInternalName As String, ByVal oObject As Object, ByVal sComment As String, Optional ByVal sName As String = Nothing, _
                                                 Optional ByVal ExtraTag As Object = Nothing, _
                                                 Optional ByVal sCodeList As String = "", Optional ByVal oDefault As Object = Nothing, Optional ByVal lParam As Object = Nothing) As lParameter

            Try
                Dim olPar As lParameter
                Dim olPar1 As lParameter
                Dim bT As Type

                Dim olTag As scInterface = Nothing
                If TypeOf oObject Is scInterface Then
                    olTag = oObject
                End If
                Select Case bField
                    Case TypeOfPar.T_Field
                        Dim oTrans As System.Reflection.FieldInfo = oObject.GetType.GetField(sInternalName)
                        If oTrans Is Nothing Then
                            Message("Parameter {0}: Cannot be found in object.", sInternalName)
                            Return Nothing
                        End If
                        bT = oTrans.FieldType
                        olPar = New lParameterField(sInternalName, oTrans, oObject)
                    Case TypeOfPar.T_Property
                        Dim oTrans As System.Reflection.PropertyInfo = oObject.GetType.GetProperty(sInternalName)
                        If oTrans Is Nothing Then
                            Message("Property {0}: Cannot be found in object.", sInternalName)
                            Return Nothing
                        End If
                        bT = oTrans.PropertyType
                        olPar = New lParameterProperty(sInternalName, oTrans, oObject, lParam)
                    Case TypeOfPar.T_Transient
                        If sName Is Nothing Then
                            sName = sInternalName
                            olPar = New lParameterTransient(sInternalName)
                        Else
                            olPar = New lParameterTransient(sName)
                        End If
                        bT = olPar.Type
                    Case Else
                        Message("Invalid Call to Add: bField={0}", bField.ToString)
                        Return Nothing
                End Select
                ' Assigned before the default and the value are set below, so that conversion
                ' messages from this parameter reach Message.
                myLp = olPar
                If sName Is Nothing Then sName = ""
                If sName.Length = 0 Then
                    If lParam Is Nothing Then
                        sName = sInternalName
                    Else
                        ' Indexed properties get the arguments in their display name. For example,
                        ' "Item" with arguments 3 and "abc" becomes "Item(3,abc)".
                        sName = sInternalName & "(" & ExpandParList(lParam) & ")"
                    End If
                End If
                olPar1 = Nothing
                Dim skey As String = sName
                If NamesCaseInsensitive Then skey = sName.ToLower

                ' Owners implementing scInterface handle conversion and formatting themselves, so
                ' their types are not checked here.
                If olTag Is Nothing Then
                    If getSCType(bT) Is Nothing Then
                        Message("Parameter {0}: Cannot handle Objects of type: {1}.", sName, bT.ToString)
                        Return Nothing
                    End If
                End If
                olPar.Comment = sComment
                If olTag IsNot Nothing Then
                    olTag.Tag(sInternalName) = ExtraTag
                    olTag.Parametervalue(sInternalName) = olPar
                End If
                ' A transient entry under the same key is taken over. It may come from ReadXMLDoc
                ' for an unknown entry or from RemoveObject. The bound parameter inherits its XML
                ' node and, further down, its value. A bound entry is replaced with a message, and
                ' its value is dropped because olPar1 is cleared.
                If ParDic.TryGetValue(skey, olPar1) Then
                    If TypeOf olPar1 Is lParameterTransient Then
                        ParDic(skey) = olPar
                        olPar.oXmlnode = olPar1.oXmlnode
                        If olTag IsNot Nothing Then
                            olTag.GetXmlNode(sInternalName, olPar.oXmlnode)
                        End If
                    Else
                        Message("Parameter {0}: changes internal parameter {1}.", sName, olPar1.sInternal)
                        ParDic(skey) = olPar
                        ' Clearing olPar1 stops the copy step at the end from pulling the value of
                        ' the replaced bound parameter.
                        olPar1 = Nothing
                    End If
                Else
                    ParDic.Add(skey, olPar)
                End If
                If sName IsNot Nothing AndAlso sName.Length > 0 Then
                    olPar.Name = sName
                Else
                    olPar.Name = sInternalName
                End If
                olPar.sCodelist = sCodeList
                ' Without an explicit default, the member's current value becomes the default.
                If oDefault Is Nothing Then
                    oDefault = olPar.Value
                    olPar.Default_Value = oDefault
                Else
                    olPar.Default_Value = oDefault
                    Try
                        ' An explicit default is also written to the member right away.
                        olPar.Value = oDefault
                    Catch ex As Exception
                        Message("Parameter {0}: {1}", olPar.Name, ex.Message)
                    End Try
                End If
                Try
                    olPar.CheckDefault()
                Catch ex As Exception
                    Message("Parameter {0}: {1}", olPar.Name, ex.Message)
                End Try
                ' Runs after the default and CheckDefault on purpose. A value held by a transient
                ' placeholder, such as one read from XML or session before the member was
                ' registered, overrides the code default. It is copied as text, so it goes through
                ' the normal conversion for the new type.
                If olPar1 IsNot Nothing Then ' value from previous parameters
                    olPar.ValueString = olPar1.ValueString
                End If
                Return olPar
            Catch ex As Exception
                Message(sInternalName & ": " & ex.ToString)
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Each argument is turned into text with ToString and joined with commas. The array must
        ''' not be Nothing.
        ''' </summary>
        Private Shared Function ExpandParList(ByVal oo() As Object) As String
            Dim sM As New System.Text.StringBuilder
            For Each oP As Object In oo
                If sM.Length > 0 Then sM.Append(",")
                sM.Append(oP.ToString())
            Next
            Return sM.ToString
        End Function
        Public Function AddParameter(ByVal sInternalName As String, ByVal oObject As Object, ByVal sComment As String, Optional ByVal sName As String = Nothing, _
                                                    Optional ByVal ExtraTag As Object = Nothing, _
                                                    Optional ByVal sCodelist As String = "", Optional ByVal oDefault As Object = Nothing) As lParameter
            Return Add(TypeOfPar.T_Field, sInternalName, oObject, sComment, sName, ExtraTag, sCodelist, oDefault)
        End Function
        Public Function AddProperty(ByVal sInternalName As String, ByVal oObject As Object, ByVal sComment As String, Optional ByVal sName As String = Nothing, _
                                                    Optional ByVal ExtraTag As Object = Nothing, _
                                                    Optional ByVal sCodelist As String = "", Optional ByVal oDefault As Object = Nothing, _
                                                    Optional ByVal lParam As Object = Nothing, Optional ByVal bAddDestroyHandler As Boolean = False) As lParameter
            Dim oLp = Add(TypeOfPar.T_Property, sInternalName, oObject, sComment, sName, ExtraTag, sCodelist, oDefault, lParam)
            If bAddDestroyHandler Then
                ' Registration happens in the constructor. The local variable itself is not needed
                ' afterwards.
                Dim oDh As New DestroyHandler(Me, oObject, oLp)
            End If
            Return oLp
        End Function

        Private Class DestroyHandler
            private mlp As lParameter
            private mscP As ScParameter
            ''' <summary>
            ''' The shared list holds every handler that was hooked up until its event fires.
            ''' HandleDestroyedEvent removes it again.
            ''' </summary>
            private shared colPs as new System.Collections.Generic.List(Of DestroyHandler) 
            Public Sub New(ByVal scP As ScParameter, ByVal oobject As Object, ByVal lp As lParameter)
                Try
                    Me.mlp = lp
                    Me.mscP = scP
                    ' Found by name through reflection. The handler signature (sender, EventArgs)
                    ' must match the event's delegate type, otherwise CreateDelegate throws and
                    ' the failure is only reported as a message.
                    Dim oEi As System.Reflection.EventInfo = oobject.GetType.GetEvent("HandleDestroyed")
                    If oEi IsNot Nothing Then
                        Dim oMeth As System.Reflection.MethodInfo = Me.GetType.GetMethod("HandleDestroyedEvent", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)
                        If oMeth IsNot Nothing Then
                            Dim oHandler As System.Delegate = System.Delegate.CreateDelegate(oEi.EventHandlerType, Me, oMeth)
                            oEi.AddEventHandler(oobject, oHandler)
                            colPs.Add(Me)
                        Else
                            mscP.Message("'HandleDestroyedEvent' missing at: {0}", lp.Name)
                        End If
                    Else
                        mscP.Message("No Event 'HandleDestroyed' for: {0}.", lp.Name)
                    End If
                Catch ex As Exception
                    mscP.Message(Me.mlp.Name & ": " & ex.ToString)
                End Try
            End Sub
            Private Sub HandleDestroyedEvent(ByVal sender As Object, ByVal e As System.EventArgs)
                Try
                    ' Passing the sender makes RemoveObject unbind only when the parameter still
                    ' points to this object.
                    mscP.RemoveObject(Me.mlp.Name, sender)
                    colPs.Remove(Me)
                Catch ex As Exception
                    mscP.Message(Me.mlp.Name & ": " & ex.ToString)
                End Try
            End Sub
        End Class
        Public Function AddTransient(ByVal sComment As String, ByVal sName As String, _
                                                   Optional ByVal ExtraTag As Object = Nothing, _
                                                   Optional ByVal sCodelist As String = "", Optional ByVal oDefault As Object = Nothing, Optional ByVal lParam As Object = Nothing) As lParameter
            Return Add(TypeOfPar.T_Transient, sName, Nothing, sComment, sName, ExtraTag, sCodelist, oDefault, lParam)
        End Function

        ''' <summary>
        ''' This adds all variables XXX that have a genuine attribute "scparAttribute" for a
        ''' parameter-system parameter.
        ''' </summary>
        ''' <param name="oObject">This is the object covering the fields of the parameters.
        ''' </param>
        Public Sub AddObject(ByVal oObject As Object)
            Try
                Dim ofI As System.Reflection.FieldInfo() = oObject.GetType.GetFields()
                For Each oi As System.Reflection.FieldInfo In ofI
                    Dim oParAttr As scParAttribute() = CType(oi.GetCustomAttributes(GetType(scParAttribute), False), scParAttribute())
                    If oParAttr.Length > 0 Then
                        Dim oPa As scParAttribute = oParAttr(0)
                        ' The attribute's Sp3dType is passed as ExtraTag.
                        AddParameter(oi.Name, oObject, oPa.Description, oPa.Name, oPa.Sp3dType, oPa.Codelist, oPa.[Default])
                    End If
                Next
                Dim opI As System.Reflection.PropertyInfo() = oObject.GetType.GetProperties()
                For Each oi As System.Reflection.PropertyInfo In opI
                    Dim oParAttr As scParAttribute() = CType(oi.GetCustomAttributes(GetType(scParAttribute), False), scParAttribute())
                    If oParAttr.Length > 0 Then
                        Dim oPa As scParAttribute = oParAttr(0)
                        AddProperty(oi.Name, oObject, oPa.Description, oPa.Name, oPa.Sp3dType, oPa.Codelist, oPa.[Default], , False)
                    End If
                Next
            Catch ex As Exception
                Message(ex.ToString)
            End Try

        End Sub
        ''' <summary>
        ''' The removes the parameter pointing to the object. 
        ''' </summary>
        ''' <param name="sName">Name of the parameter.</param>
        ''' <returns>Returns true if successful.</returns>
        ''' <remarks></remarks>
        Public Function Remove(ByVal sName As String) As Boolean
            Try
                If NamesCaseInsensitive Then sName = sName.ToLower
                Dim olPar As lParameter = Nothing
                If ParDic.TryGetValue(sName, olPar) Then
                    ' Drops the binding and the value. RemoveObject keeps the value instead.
                    ParDic.Remove(sName)
                    Return True
                Else
                    Me.Message("Parameter not found: {0}", sName)
                End If
            Catch ex As Exception
                Message(ex.ToString)
            End Try
            Return False
        End Function
        ''' <summary>
        ''' Removes the object from the parameter list.<br />
        ''' The name must belong to a bound parameter.<br />
        ''' If the parameter is known, the final value is written to an internal variable,<br />
        ''' so that the value is available, but the binding is removed.<br />
        ''' </summary>
        ''' <param name="sName">Name of the parameter.</param>
        ''' <param name="oObject">IN: if not Null, value is write to the Xmlnode, otherwise the correspondig object should exists.</param>
        ''' <returns>Returns true if the parameter is successful.</returns>
        ''' <remarks></remarks>
        Public Function RemoveObject(ByVal sName As String, Optional ByVal oObject As Object = Nothing) As Boolean
            Try
                Dim sn As String
                If NamesCaseInsensitive Then
                    sn = sName.ToLower
                Else
                    sn = sName
                End If
                Dim olPar As lParameter = Nothing
                If ParDic.TryGetValue(sn, olPar) Then
                    If oObject IsNot Nothing Then
                        ' When an object is given, only its own binding is removed. If the name
                        ' was re-registered to another object in the meantime, this returns False
                        ' with no message.
                        If olPar.oObject IsNot oObject Then Return False
                    End If
                    If TypeOf olPar Is lParameterTransient Then
                        Return True
                    Else
                        ' Replaces the bound parameter with a transient that keeps its text value,
                        ' comment, default, visibility, list item and XML node. The value stays
                        ' available and is still written, and a later Add under the same name
                        ' takes it back.
                        Dim olParTrans As New lParameterTransient(sName)
                        olParTrans.sInternal = olPar.sInternal
                        olParTrans.Comment = olPar.Comment
                        olParTrans.Default_Value = olPar.Default_Value
                        olParTrans.oLVItem = olPar.oLVItem
                        olParTrans.eActive = olPar.eActive
                        olParTrans.sCodelist = olPar.sCodelist
                        ' Stored as a string, so the transient's Type becomes System.String.
                        olParTrans.Value = olPar.ValueString
                        olParTrans.oXmlnode = olPar.oXmlnode
                        If olParTrans.oXmlnode IsNot Nothing AndAlso _
                                olPar.oObject IsNot Nothing AndAlso TypeOf olPar.oObject Is scInterface Then
                            Dim oS As scInterface = olPar.oObject
                            oS.WriteXmlNode(olPar.sInternal, olParTrans.oXmlnode)
                        End If
                        ParDic(sn) = olParTrans
                        Return True
                    End If
                Else
                    Me.Message("Parameter not found: {0}", sName)
                End If
            Catch ex As Exception
                Message(ex.ToString)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Applies the same case folding as the keys.
        ''' </summary>
        Public Function TryGetValue(ByVal sName As String, ByRef lP As lParameter) As Boolean
            If NamesCaseInsensitive Then sName = sName.ToLower
            Return ParDic.TryGetValue(sName, lP)
        End Function
        ''' <summary>
        ''' The live dictionary is returned, so changes by the caller affect this object directly.
        ''' </summary>
        Public ReadOnly Property Dictionary() As Dictionary(Of String, lParameter)
            Get
                Return ParDic
            End Get
        End Property
        ''' <summary>
        ''' Gets or Sets a value(string) from the parameter that is saved in the (sName)lParameter object.<br />
        ''' Sets also a new transient parameter if sName starts with an "*".
        ''' </summary>
        ''' <param name="sName">IN: Name of the parameter</param>
        ''' <value>IN: Value(string) for transient parameter.<br />
        ''' If oName starts with "*", then a transient variable is added, if not already existing.
        ''' </value>
        ''' <returns>Value as string of parameter sName if it exists, otherwise nothing.</returns>
        ''' <remarks>This is the preferred interface to use the parameter system between objects.</remarks>
        Default Public Property Parameter(ByVal sName As String) As Object
            Get
                If NamesCaseInsensitive Then sName = sName.ToLower
                Dim oPL As lParameter = Nothing
                If ParDic.TryGetValue(sName, oPL) Then
                    Return oPL.Value
                Else
                    Me.Message("Unknown Parameter: {0}", sName)
                End If
                Return Nothing
            End Get
            Set(ByVal value As Object)
                If NamesCaseInsensitive Then sName = sName.ToLower
                Dim oPL As lParameter = Nothing
                If ParDic.TryGetValue(sName, oPL) Then
                    oPL.Value = value
                Else
                    Me.Message("Unknown Parameter: {0}", sName)
                End If
            End Set
        End Property
        Public Property Value(ByVal sName As String) As String
            Get
                If NamesCaseInsensitive Then sName = sName.ToLower
                If ParDic.TryGetValue(sName, myLp) Then
                    Return myLp.ValueString
                Else
                    Me.Message("Unknown Parameter: {0}", sName)
                End If
                Return Nothing
            End Get
            Set(ByVal value As String)
                If NamesCaseInsensitive Then sName = sName.ToLower
                If ParDic.TryGetValue(sName, myLp) Then
                    ' The exact key is tried first. A key starting with "*" is then tried without
                    ' the star, and a transient is created if it is still missing.
                    myLp.ValueString = value
                ElseIf sName.StartsWith("*") Then
                    sName = sName.Substring(1)
                    If ParDic.TryGetValue(sName, myLp) Then
                        myLp.ValueString = value
                    Else
                        myLp = AddTransient("", sName)
                        myLp.ValueString = value
                    End If
                Else
                    Me.Message("Unknown Parameter: {0}", sName)
                End If
            End Set
        End Property
        Public WriteOnly Property Values() As String
            Set(ByVal value As String)
                Try
                    Dim iPos As Integer = 0
                    Dim sName As String = ""
                    Dim sValue As String = ""
                    ' Parses lists such as a=1, b="x,y", c="say ""hi""". Commas inside quotes
                    ' belong to the value, and "" stands for one quote.
                    While iPos < value.Length
                        Call SkipBlanks(iPos, value, True)
                        If findName(iPos, value, sName) Then
                            Call findValue(iPos, value, sValue, True)
                            Me.Value(sName) = sValue
                        Else
                            Call skipToNextComma(iPos, value)
                        End If
                    End While
                Catch ex As Exception
                    Message(ex.ToString)
                End Try
            End Set
        End Property
        Private Sub SkipBlanks(ByRef Ipos As Integer, ByVal sText As String, ByVal bMultiple As Boolean)
            Do While Ipos < sText.Length
                If Ipos >= sText.Length Then Exit Do
                Select Case sText.Substring(Ipos, 1)
                    Case ","
                        Ipos = Ipos + 1
                        ' With bMultiple False, only one comma is consumed. ParseParameter uses
                        ' this mode.
                        If bMultiple = False Then Exit Do
                    Case " ", vbTab
                        Ipos = Ipos + 1
                    Case ControlChars.Cr, ControlChars.Lf
                        Ipos = Ipos + 1
                    Case Else
                        Exit Do
                End Select
            Loop
        End Sub
        Private Function findName(ByRef iPos As Integer, ByVal sText As String, ByRef sName As String) As Boolean
            If iPos >= sText.Length Then
                Message("Missing Name at position: " & iPos & " in: " & sText)
                Return False
            End If
            ' The name is the text up to the next '='. Spaces before the '=' stay part of the
            ' name.
            Dim iNext As Integer = sText.IndexOf("=", iPos)
            If iNext < 0 Then
                Message("Missing Name at position: " & iPos & " in: " & sText)
                Return False
            End If
            sName = sText.Substring(iPos, iNext - iPos)
            iPos = iNext + 1
            Return True
        End Function
        Private Function findValue(ByRef iPos As Integer, ByVal sText As String, ByRef sValue As String, ByVal bMultipleComma As Boolean) As Boolean
            Call SkipBlanks(iPos, sText, bMultipleComma)
            ' At the end of the text the value is empty and False is returned.
            If iPos >= sText.Length Then
                sValue = ""
                Return False
            End If
            If sText.Substring(iPos, 1) = """" Then
                'string
                Dim iNext As Integer = sText.IndexOf("""", iPos + 1)
                Do
                    ' An unterminated string takes the rest of the text and ends the parse.
                    If iNext < 0 Then
                        Message("String without end: " & sText)
                        sValue = sText.Substring(iPos + 1)
                        iPos = sText.Length
                        Return False
                    End If
                    ' A quote followed by another quote is an escaped quote, so the search
                    ' continues past the pair.
                    If iNext + 1 < sText.Length AndAlso sText.Substring(iNext + 1, 1) = """" Then
                        iNext = sText.IndexOf("""", iNext + 2)
                    Else
                        Exit Do
                    End If
                Loop
                sValue = sText.Substring(iPos + 1, iNext - iPos - 1)
                sValue = Replace(sValue, """""", """")
                iPos = iNext + 1
                Return True
            End If
            Dim iNextSingle As Integer = sText.IndexOf(",", iPos)
            If iNextSingle < 0 Then
                sValue = sText.Substring(iPos)
                iPos = sText.Length
            Else
                ' An unquoted value runs to the next comma and is not trimmed.
                sValue = sText.Substring(iPos, iNextSingle - iPos)
                iPos = iNextSingle + 1
            End If
            Return True
        End Function
        Private Sub skipToNextComma(ByRef iPos As Integer, ByVal sText As String)
            If iPos >= sText.Length Then Exit Sub
            Dim iNextSingle As Integer = sText.IndexOf(",", iPos)
            If iNextSingle < 0 Then
                ' Moves past the end so the loop in Values stops.
                iPos = sText.Length + 1
            Else
                iPos = iNextSingle + 1
            End If
        End Sub
        Public Property Active(ByVal sName As String) As ParameterVisibility
            Get
                If NamesCaseInsensitive Then sName = sName.ToLower
                Dim oPar As lParameter = Nothing
                If ParDic.TryGetValue(sName, oPar) Then
                    Return oPar.eActive
                End If
                Message("Unknown parameter: {0}", sName)
                ' An unknown name reports InVisible, with all bits set.
                Return ParameterVisibility.InVisible
            End Get
            Set(ByVal value As ParameterVisibility)
                If NamesCaseInsensitive Then sName = sName.ToLower
                Dim oPar As lParameter = Nothing
                If ParDic.TryGetValue(sName, oPar) Then
                    oPar.eActive = value
                Else
                    Message("Unknown parameter: {0}", sName)
                End If
            End Set
        End Property
        Public Function ReadFromSession(ByRef sMsg As String, Optional ByVal sMainKey As String = "") As Integer
            Try
                Dim olMgr As Ingr.SP3D.Common.Client.Services.Preferences = Ingr.SP3D.Common.Client.Services.ClientServiceProvider.Preferences
                Dim olDoc As New System.Xml.XmlDocument
                ' With no resolver, the document does not load external DTDs or entities that the
                ' text may reference.
                olDoc.XmlResolver = Nothing
                Dim sPath As String = "Configuration/Parameters"
                Dim sKey As String
                Dim olSb As New System.Text.StringBuilder
                If sMainKey.Length = 0 Then
                    sMainKey = ProgramName
                End If
                ' Reads key_1, key_2 and so on until one is empty, at most 100. The main key holds
                ' the final piece, which mirrors the order WriteToSession uses.
                For i As Integer = 1 To 100
                    sKey = sMainKey & "_" & CStr(i)
                    Dim sValue = olMgr.GetStringValue(sKey, "")
                    If sValue.Length = 0 Then
                        Exit For
                    End If
                    olSb.Append(sValue)
                Next i
                sKey = sMainKey
                Dim sVal As String = olMgr.GetStringValue(sKey, "")
                ' A missing main key means nothing was stored. This returns 1, a message rather
                ' than an error, and leaves every value unchanged.
                If sVal.Length = 0 Then Return 1
                olSb.Append(sVal)
                sVal = olSb.ToString
                olDoc.LoadXml(sVal)
                Return ReadXMLDoc(sMsg, olDoc)
            Catch ex As Exception
                sMsg = ex.ToString
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Writes the value of the variables in the session area.<br />
        ''' The storage area is shared with all modules for the same program.
        ''' </summary>
        ''' <param name="sMsg">OUT: If there was a problem, this string contains the message string.</param>
        ''' <returns>0=Ok, positive 'sMsg contains Message, not an error, negative Error.</returns>
        ''' <remarks></remarks>
        Public Function WriteToSession(ByRef sMsg As String, Optional ByRef sMainKey As String = "") As Integer
            Try
                Dim olMgr As Ingr.SP3D.Common.Client.Services.Preferences = Ingr.SP3D.Common.Client.Services.ClientServiceProvider.Preferences
                Dim olDoc As New System.Xml.XmlDocument
                Dim sPath As String = "Configuration/Parameters"
                ' Starts from a fresh document, so only the current parameters are stored, without
                ' descriptions.
                olDoc.LoadXml("<Configuration>" & vbCrLf & "<Parameters/>" & vbCrLf & "</Configuration>")
                Dim i As Integer = WriteXMLDoc(sMsg, olDoc)
                If i <> 0 Then
                    Return i
                End If
                ' sMainKey is ByRef, so an empty argument comes back set to ProgramName.
                If sMainKey.Length = 0 Then sMainKey = ProgramName
                Dim sVal As String = olDoc.OuterXml
                Dim sNextKey As String
                Dim k As Integer = 1
                ' Splits the XML into chunks of MaxString characters. For example, 90,000
                ' characters go to key_1 (40,000) and key_2 (40,000), and the last 10,000 go to
                ' the main key.
                Do While sVal.Length > MaxString
                    sNextKey = sMainKey & "_" & CStr(k)
                    olMgr.SetValue(sNextKey, sVal.Substring(0, MaxString))
                    sVal = sVal.Substring(MaxString)
                    k = k + 1
                Loop
                ' Clears the first unused chunk key. A longer earlier write would otherwise leave
                ' a stale chunk there that ReadFromSession would append. One key is enough because
                ' the read stops at the first empty chunk.
                sNextKey = sMainKey & "_" & CStr(k)
                Dim sOldVal As String = olMgr.GetStringValue(sNextKey, "")
                If sOldVal.Length > 0 Then olMgr.SetValue(sNextKey, "")
                sNextKey = sMainKey
                olMgr.SetValue(sNextKey, sVal)
                Return 0
            Catch ex As Exception
                sMsg = ex.ToString
                Return -1
            End Try
        End Function
        ''' <summary>
        ''' Reads the value of the variables in the session area.<br />
        ''' Only the parameters with the flag: bNoReadSession =false are regarded.<br />
        ''' This means, that in incomplete sessions the entries in the parameter class are not changed,<br />
        ''' instead other vars MUST be better set together with the flag bNoReadSession.
        ''' </summary>
        ''' <param name="sMsg">OUT: If there was a problem, this string contains the message string.</param>
        ''' <returns>0=Ok, positive 'sMsg contains Message, not an error, negative Error.</returns>
        ''' <remarks>Obsolete since 16.9.2010</remarks>
        <Obsolete("This method is deprecated, use ReadFromSession instead.")> _
        Public Function ReadSession(ByRef sMsg As String) As Integer
            Try
                Dim olMgr As Ingr.SP3D.Common.Client.Services.Preferences = Ingr.SP3D.Common.Client.Services.ClientServiceProvider.Preferences
                Dim oLp As lParameter
                Dim sName As String
                ReadSession = -1
                sMsg = ""
                For Each i As KeyValuePair(Of String, lParameter) In ParDic
                    oLp = i.Value
                    If oLp.eActive And ParameterVisibility.NotReadSession Then Continue For
                    ' Old-style key: program name and parameter name with no separator.
                    sName = ProgramName & oLp.Name
                    Select Case oLp.Type.ToString
                        Case "System.String"
                            Dim sDef As String = olMgr.GetStringValue(sName, Parameter(oLp.Name))
                            ' The marker stands for "equal to the default", so a changed default
                            ' in code takes effect.
                            If sDef = mCodeForDefault Then
                                oLp.ValueString = oLp.Default_Value
                            Else
                                oLp.ValueString = sDef
                            End If
                        Case "System.Int32", "System.Int64"
                            oLp.ValueString = olMgr.GetIntegerValue(sName, Parameter(oLp.Name))
                        Case "System.Boolean"
                            oLp.ValueString = olMgr.GetBooleanValue(sName, Parameter(oLp.Name))
                        Case "System.Double"
                            oLp.ValueString = olMgr.GetDoubleValue(sName, Parameter(oLp.Name))
                        Case Else
                            If oLp.Type.IsEnum Then
                                oLp.ValueString = olMgr.GetIntegerValue(sName, Parameter(oLp.Name))
                                Continue For
                            End If
                            Message("Parameter {0}: Unknown Parameter vbtyp: {1}.", oLp.Name, oLp.Type.ToString)
                    End Select
                Next
                Return 0
            Catch ex As Exception
                sMsg = ex.ToString
                Return -1
            End Try
        End Function
        ''' <summary>
        ''' Writes the value of the variables in the session area.<br />
        ''' The storage area is shared with all modules for the same program.
        ''' </summary>
        ''' <param name="sMsg">OUT: If there was a problem, this string contains the message string.</param>
        ''' <param name="sNames">IN: optional, list of names of values to be written. Names are comma separated.<br />
        ''' If given, the IN flags are ignored. In names given not a registered name, 
        ''' the value is ignored.</param>
        ''' <returns>0=Ok, positive 'sMsg contains Message, not an error, negative Error.</returns>
        ''' <remarks>Obsolete since 16.9.2010</remarks>
        <Obsolete("This method is deprecated, use WriteToSession instead.")> _
        Public Function WriteSession(ByRef sMsg As String, Optional ByRef sNames As String = "") As Integer
            Try
                Dim olMgr As Ingr.SP3D.Common.Client.Services.Preferences = Ingr.SP3D.Common.Client.Services.ClientServiceProvider.Preferences
                Dim oLp As lParameter = Nothing
                Dim sName As String
                WriteSession = -1
                sMsg = ""
                If sNames.Length > 0 Then
                    For Each i As KeyValuePair(Of String, lParameter) In ParDic
                        i.Value.bModifiedl = False
                    Next i
                    Dim olAst() As String = Split(sNames, ",")
                    For Each sC As String In olAst
                        ' Names are looked up as given, so they must match the stored key form,
                        ' which is lower case when case-insensitive.
                        If ParDic.TryGetValue(sC.Trim, oLp) Then
                            oLp.bModifiedl = True
                        Else
                            Message("Unknown Parameter: {0}", sC.Trim)
                        End If
                    Next sC
                Else
                    For Each i As KeyValuePair(Of String, lParameter) In ParDic
                        If i.Value.eActive And ParameterVisibility.NotWriteSession Then
                            i.Value.bModifiedl = False
                        Else
                            i.Value.bModifiedl = True
                        End If
                    Next
                End If
                For Each i As KeyValuePair(Of String, lParameter) In ParDic
                    oLp = i.Value
                    If i.Value.bModifiedl Then
                        sName = ProgramName & oLp.Name
                        Select Case oLp.Type.ToString
                            Case "System.String"
                                Dim sValue As String = CStr(Me(oLp.Name))
                                If sValue = oLp.Default_Value Then
                                    olMgr.SetValue(sName, mCodeForDefault)
                                Else
                                    olMgr.SetValue(sName, sValue)
                                End If
                            Case "System.Int32", "System.Int64"
                                olMgr.SetValue(sName, CInt(Me(oLp.Name)))
                            Case "System.Boolean"
                                olMgr.SetValue(sName, CBool(Me(oLp.Name)))
                            Case "System.Double"
                                olMgr.SetValue(sName, CDbl(Me(oLp.Name)))
                            Case Else
                                If oLp.Type.IsEnum Then
                                    olMgr.SetValue(sName, CInt(Me(oLp.Name)))
                                    Continue For
                                End If
                                Message("Parameter {0}: Unknown Parameter vbtyp: {1}.", oLp.Name, oLp.Type.ToString)
                        End Select
                    End If
                Next
                Return 0
            Catch ex As Exception
                sMsg = ex.ToString
                Return -1
            End Try
        End Function
        ''' <summary>
        ''' Reads the values of the parameters from a given XML document or node.<br />
        '''  Only the parameters with the flag: bNoReadFile =false are regarded.
        ''' </summary>
        ''' <param name="sMsg">OUT: If there was a problem, this string contains the message string.</param>
        ''' <param name="sFilePath">IN: Full path of the xml file to read the parameters.</param>
        ''' <param name="oDoc">OUT: The XML contact of the file (optional) the caller might then modify this document and write and
        ''' save the file.</param>
        ''' <param name="sPath">IN: Path of the node of form: "path/xyz" which contains the parameter data.<br />
        ''' optx, default as given "Configuration/Parameters".</param>
        ''' <returns>0=Ok, positive 'sMsg contains Message, not an error, negative Error.</returns>
        ''' <remarks></remarks>
        Public Function ReadXMLFile(ByRef sMsg As String, ByVal sFilePath As String, Optional ByVal sPath As String = "Configuration/Parameters", Optional ByRef oDoc As System.Xml.XmlDocument = Nothing) As Integer
            Try
                oDoc = New System.Xml.XmlDocument
                oDoc.XmlResolver = Nothing
                sMsg = ""
                ReadXMLFile = -1
                If Not System.IO.File.Exists(sFilePath) Then
                    sMsg = "File does not exist: " & sFilePath
                    ' A missing file is a message (1), not an error.
                    Return 1
                Else
                    Try
                        oDoc.Load(sFilePath)
                    Catch ex As Exception
                        sMsg = "Error Loading the configuration file: " & sFilePath
                        Return -1
                    End Try
                End If
                Return ReadXMLDoc(sMsg, oDoc, sPath)
            Catch ex As Exception
                sMsg = ex.ToString
                Return -1
            End Try
        End Function
        Public Function ReadXMLDoc(ByRef sMsg As String, ByVal oDoc As System.Xml.XmlDocument, Optional ByVal sPath As String = "Configuration/Parameters", Optional ByVal bPreferXMLComment As Boolean = False, Optional ByVal oXmlNode As System.Xml.XmlNode = Nothing) As Integer
            Try
                ReadXMLDoc = -1
                sMsg = ""
                Dim oNodeP As System.Xml.XmlNode
                If oXmlNode IsNot Nothing Then
                    oNodeP = oXmlNode
                Else
                    oNodeP = oDoc.SelectSingleNode(sPath)
                    If oNodeP Is Nothing Then
                        sMsg = "No node with path: " & sPath

                        Return -1
                    End If
                End If
                Dim oParChild As System.Xml.XmlNode
                For Each oParChild In oNodeP.ChildNodes
                    If oParChild.Name.ToLower = "parameter" Then
                        ' A Parameter element without a Name attribute throws here. The whole read
                        ' then ends with -1, and the entries before it are already applied.
                        Dim sn As String = oParChild.Attributes.GetNamedItem("Name").Value
                        Dim sVal As String = getxmlAttribute(oParChild, "Value", "")
                        Dim sName As String
                        If NamesCaseInsensitive Then
                            sName = sn.ToLower
                        Else
                            sName = sn
                        End If
                        Dim op As lParameter = Nothing
                        Dim bFound As Boolean = ParDic.TryGetValue(sName, op)
                        If Not bFound Then bFound = checkForArray(sn, op, oParChild)
                        ' An entry in the file that matches no registered parameter is kept as a
                        ' transient, with its Description and Default. It survives a later write,
                        ' and a later Add under the same name picks up its value.
                        If Not bFound Then
                            op = AddTransient("", sn)
                            op.Comment = getxmlAttribute(oParChild, "Description", "")
                            op.Default_Value = getxmlAttribute(oParChild, "Default", "")
                            bFound = True
                        End If
                        If bFound Then
                            ' Checked after lookup and creation. A transient created just above
                            ' has visibility Always, so it is always read.
                            If (op.eActive And ParameterVisibility.NotReadFile) Then
                                Message("Parameter {0} will not be read from XML file.", sn)
                                Continue For
                            End If
                            ' Keeps the node, so a later WriteXMLDoc can carry over extra
                            ' attributes and child nodes of entries not owned by an scInterface.
                            op.oXmlnode = oParChild
                            Dim sIsDefault As String = getxmlAttribute(oParChild, "IsDefault", "0")
                            If bPreferXMLComment Then
                                op.Comment = getxmlAttribute(oParChild, "Description", op.Comment)
                            End If
                            ' IsDefault="1" means the value was equal to the default when it was
                            ' saved. If the default in code has changed since then, the new
                            ' default is used instead of the stored value. For example, a stored
                            ' Value="5" with IsDefault="1" and a current default of 10 gives 10.
                            ' Transient entries are excluded because their default also comes from
                            ' the file.
                            If sIsDefault = "1" And (Not TypeOf op Is lParameterTransient) Then
                                Dim sNewDef As String = op.FormatValue(op.Default_Value)
                                If sVal <> sNewDef Then
                                    Message("Parameter '{0}' changed default value. New default used: {1}", sn, sNewDef)
                                    op.Value = op.Default_Value
                                Else
                                    op.ValueString = sVal
                                End If
                            Else
                                op.ValueString = sVal
                            End If
                            If op.oObject IsNot Nothing AndAlso TypeOf op.oObject Is scInterface Then
                                Dim oi As scInterface = op.oObject
                                ' The owner receives the parent node, not the Parameter element.
                                oi.GetXmlNode(op.sInternal, oNodeP)
                            End If
                        End If
                    End If
                Next oParChild
                Return 0
            Catch ex As Exception
                sMsg = ex.ToString
                Return -1
            End Try
        End Function

        Private Function checkForArray(ByVal sName As String, ByRef op As lParameter, ByVal oChild As System.Xml.XmlNode) As Boolean
            Try
                ' An entry such as "Item(3,abc)" is matched to the indexed property registered as
                ' "Item". It is registered as a new parameter with those index arguments.
                Dim iPos As Integer = sName.IndexOf("("c)
                If iPos < 0 Then Return False
                Dim skey1 As String = sName.Substring(0, iPos)
                Dim skey As String = skey1
                If NamesCaseInsensitive Then skey = skey.ToLower
                Dim oPp As lParameterProperty = Nothing
                If ParDic.TryGetValue(skey, oPp) Then
                    If Not TypeOf oPp Is lParameterProperty Then Return False
                    If oPp.Parameters Is Nothing Then Return False
                    Dim sPars As String = sName.Substring(iPos + 1)
                    If sPars.EndsWith(")") Then sPars = sPars.Substring(0, sPars.Length - 1)
                    Dim sa() As String = ParseParameter(sPars)
                    ' Each parsed argument is converted to the type of the index argument that was
                    ' registered. Missing arguments take the registered value, and extra ones are
                    ' ignored.
                    Dim oO(oPp.Parameters.Length - 1) As Object
                    For i As Integer = 0 To oPp.Parameters.Length - 1
                        If i < sa.Length Then
                            Select Case oPp.Parameters(i).GetType.Name
                                Case "String"
                                    oO(i) = sa(i)
                                Case "Int32"
                                    oO(i) = CInt(sa(i))
                                Case "Int64"
                                    oO(i) = CLng(sa(i))
                                Case "Double"
                                    oO(i) = CDbl(sa(i))
                                Case Else
                                    Debug.Print("Check here for type " & oPp.Parameters(i).GetType.Name)
                                    oO(i) = sa(i)
                            End Select
                        Else
                            oO(i) = oPp.Parameters(i)
                        End If
                    Next
                    Dim oTag As Object = Nothing
                    If TypeOf oPp.oObject Is scInterface Then
                        Dim oWi As scInterface = oPp.oObject
                        oTag = oWi.Tag(oPp.sInternal)
                    End If
                    op = AddProperty(skey1, oPp.oObject, "", skey1 & "(" & ExpandParList(oO) & ")", oTag, oPp.sCodelist, Nothing, oO, False)
                    If op Is Nothing Then
                        Return False ' Cannot add.
                    End If
                    op.Comment = getxmlAttribute(oChild, "Description", "")
                    op.Default_Value = getxmlAttribute(oChild, "Default", "")
                    Return True
                End If
                Return False
            Catch ex As Exception
                RaiseEvent MessageEv(ex.Message)
                Return False
            End Try
        End Function
        Private Function ParseParameter(ByVal sTextIn As String) As String()
            Dim iPos As Integer = 0
            Dim sVal As String = ""
            Dim sR() As String = Nothing
            Dim j As Integer = 0
            While iPos < sTextIn.Length
                ' Reads comma-separated values. Quoted parts follow the same rules as Values, and
                ' empty elements are skipped.
                If findValue(iPos, sTextIn, sVal, False) Then
                    ReDim Preserve sR(j)
                    sR(j) = sVal
                    j = j + 1
                End If
            End While
            Return sR
        End Function

        ''' <summary>
        ''' Writes the parameters as XML nodes to a given XMLdocument.
        ''' </summary>
        ''' <param name="sMsg">OUT: If there was a problem, this string contains the message string.</param>
        ''' <param name="oDoc">IN/OUT: The XML of the configuration file with the settings. The caller should
        ''' take care that these settings are saved persistently.</param>
        ''' <param name="bIncludeDesc">IN: Flag if description is to be included.</param>
        ''' <param name="sPath">optional path in the xml file, default as given: "Configuration/Parameters".</param>
        ''' <param name="bOverwriteAll">Erases all nodes in the node with path spath.</param>
        ''' <returns>0=Ok, positive 'sMsg contains Message, not an error, negative Error.</returns>
        ''' <remarks></remarks>
        Public Function WriteXMLDoc(ByRef sMsg As String, ByVal oDoc As System.Xml.XmlDocument, _
                             Optional ByVal bIncludeDesc As Boolean = False, _
                             Optional ByVal sPath As String = "Configuration/Parameters", _
                             Optional ByVal bOverwriteAll As Boolean = False, Optional ByRef oNodeForSave As System.Xml.XmlNode = Nothing) As Integer

            Dim oParChild As System.Xml.XmlNode
            Dim oAttr As System.Xml.XmlNode
            Dim oAttrDef As System.Xml.XmlNode
            Dim oParToAdd As System.Xml.XmlNode
            Dim sName As String
            Dim op As lParameter
            Dim sTmp As String = ""
            Try

                WriteXMLDoc = -1
                sMsg = ""
                Dim oNodeP As System.Xml.XmlNode
                If oNodeForSave IsNot Nothing Then
                    oNodeP = oNodeForSave
                Else
                    oNodeP = oDoc.SelectSingleNode(sPath)
                    If oNodeP Is Nothing Then
                        sMsg = "Cannot find node: " & sPath
                        Return -1
                    End If
                End If
                ' bModifiedl is reused here as a "done or skip" mark. Parameters flagged
                ' NotWriteFile start as done, so existing nodes for them are left as they are and
                ' no new nodes are created.
                For Each i As KeyValuePair(Of String, lParameter) In ParDic
                    op = i.Value
                    If (op.eActive And ParameterVisibility.NotWriteFile) Then
                        op.bModifiedl = True
                    Else
                        op.bModifiedl = False
                    End If
                Next
                If bOverwriteAll Then
                    ' XmlNode.RemoveAll drops all child nodes and also the attributes of the
                    ' parameters node itself.
                    oNodeP.RemoveAll()
                End If
                ' First pass: updates Parameter nodes already in the document that match a
                ' registered name. Nodes with unknown names, for example from other modules
                ' sharing the file, stay untouched. If several nodes have the same name, only the
                ' first is updated.
                For Each oParChild In oNodeP.ChildNodes
                    If oParChild.Name.ToLower = "parameter" Then
                        sName = getxmlAttribute(oParChild, "Name", "")
                        If sName.Length = 0 Then Continue For
                        sTmp = "Modifying " & sName & ": "
                        If NamesCaseInsensitive Then
                            sName = sName.ToLower
                        End If
                        op = Nothing
                        If ParDic.TryGetValue(sName, op) Then
                            If Not op.bModifiedl Then ' just here it is modified
                                oAttr = oDoc.CreateNode(System.Xml.XmlNodeType.Attribute, "Value", "")
                                oAttr.Value = op.ValueString
                                oParChild.Attributes.SetNamedItem(oAttr)
                                oAttrDef = oDoc.CreateNode(System.Xml.XmlNodeType.Attribute, "IsDefault", "")

                                ' IsDefault is decided by comparing formatted strings, so the
                                ' comparison is exact text. For doubles it uses the invariant
                                ' form.
                                Dim sDefault As String = op.FormatValue(op.Default_Value)
                                If oAttr.Value = sDefault Then
                                    oAttrDef.Value = "1"
                                Else
                                    oAttrDef.Value = "0"
                                End If
                                oParChild.Attributes.SetNamedItem(oAttrDef)
                                If bIncludeDesc Then
                                    oAttr = oDoc.CreateNode(System.Xml.XmlNodeType.Attribute, "Default", "")
                                    oAttr.Value = sDefault
                                    oParChild.Attributes.SetNamedItem(oAttr)
                                    oAttr = oDoc.CreateNode(System.Xml.XmlNodeType.Attribute, "Description", "")
                                    oAttr.Value = op.Comment

                                    oParChild.Attributes.SetNamedItem(oAttr)
                                End If
                                If op.oObject IsNot Nothing AndAlso TypeOf op.oObject Is scInterface Then
                                    Dim oi As scInterface = op.oObject
                                    oi.WriteXmlNode(op.sInternal, oParChild)
                                Else
                                    If op.oXmlnode IsNot Nothing Then
                                        For Each oAt As System.Xml.XmlNode In op.oXmlnode.Attributes
                                            Select Case oAt.Name
                                                Case "Name", "Value"
                                                Case "Default", "Description", "IsDefault"
                                                Case Else ' any attributes, copied into this document
                                                    oParChild.Attributes.SetNamedItem(oDoc.ImportNode(oAt, True))
                                            End Select

                                        Next oAt
                                        For Each oPartNode As System.Xml.XmlNode In op.oXmlnode.ChildNodes
                                            oParChild.AppendChild(oPartNode)
                                        Next oPartNode
                                    End If
                                End If
                                op.bModifiedl = True
                            End If
                        End If
                    End If
                Next oParChild
                ' Second pass: appends a new Parameter node for every parameter that had no node
                ' and is not excluded.
                For Each i As KeyValuePair(Of String, lParameter) In ParDic
                    op = i.Value
                    If Not op.bModifiedl Then
                        ' not yet done:
                        sTmp = "Creating " & op.Name & ": "
                        Debug.Print(sTmp)
                        oParToAdd = oDoc.CreateNode(System.Xml.XmlNodeType.Element, "Parameter", "")
                        oNodeP.AppendChild(oParToAdd)
                        oAttr = oDoc.CreateNode(System.Xml.XmlNodeType.Attribute, "Name", "")
                        oAttr.Value = op.Name
                        oParToAdd.Attributes.SetNamedItem(oAttr)
                        oAttr = oDoc.CreateNode(System.Xml.XmlNodeType.Attribute, "Value", "")
                        oAttr.Value = op.ValueString
                        oParToAdd.Attributes.SetNamedItem(oAttr)
                        oAttrDef = oDoc.CreateNode(System.Xml.XmlNodeType.Attribute, "IsDefault", "")
                        Dim sValD As String = op.FormatValue(op.Default_Value)
                        If oAttr.Value = sValD Then
                            oAttrDef.Value = "1"
                        Else
                            oAttrDef.Value = "0"
                        End If
                        oParToAdd.Attributes.SetNamedItem(oAttrDef)
                        If bIncludeDesc Then
                            oAttr = oDoc.CreateNode(System.Xml.XmlNodeType.Attribute, "Default", "")
                            oAttr.Value = sValD
                            oParToAdd.Attributes.SetNamedItem(oAttr)
                            oAttr = oDoc.CreateNode(System.Xml.XmlNodeType.Attribute, "Description", "")
                            oAttr.Value = op.Comment
                            oParToAdd.Attributes.SetNamedItem(oAttr)
                        End If

                        If op.oObject IsNot Nothing AndAlso TypeOf op.oObject Is scInterface Then
                            Dim oi As scInterface = op.oObject
                            oi.WriteXmlNode(op.sInternal, oParToAdd)
                        Else
                            If op.oXmlnode IsNot Nothing Then
                                For Each oAt As System.Xml.XmlNode In op.oXmlnode.Attributes
                                    Select Case oAt.Name
                                        Case "Name", "Value"
                                        Case "Default", "Description", "IsDefault"
                                        Case Else ' any attributes, copied into this document
                                            oParToAdd.Attributes.SetNamedItem(oDoc.ImportNode(oAt, True))
                                    End Select
                                Next oAt
                                For Each oPartNode As System.Xml.XmlNode In op.oXmlnode.ChildNodes
                                    oParToAdd.AppendChild(oPartNode)
                                Next oPartNode
                            End If
                        End If
                    End If
                Next
                Return 0
            Catch ex As Exception
                sMsg = sTmp & ex.ToString
                Return -1
            End Try
        End Function

        Public Function WriteXMLFile(ByRef sMsg As String, _
                                     ByVal sFilePath As String, _
                                     Optional ByVal bIncludeDesc As Boolean = False, _
                                     Optional ByVal sPath As String = "Configuration/Parameters", _
                                     Optional ByVal bOverwriteAll As Boolean = False, Optional ByRef oDoc As System.Xml.XmlDocument = Nothing) As Integer
            Try
                oDoc = New System.Xml.XmlDocument
                oDoc.XmlResolver = Nothing
                sMsg = ""
                WriteXMLFile = -1
                ' Loads an existing file so that content not belonging to these parameters is
                ' kept. A new file gets the empty skeleton.
                If (System.IO.File.Exists(sFilePath)) Then
                    Try
                        oDoc.Load(sFilePath)
                    Catch ex As Exception
                        sMsg = "Error Loading the configuration file: " & sFilePath
                        Return -1
                    End Try
                Else
                    oDoc.LoadXml("<Configuration>" & vbCrLf & "<Parameters/>" & vbCrLf & "</Configuration>")
                End If
                Dim iret As Integer = WriteXMLDoc(sMsg, oDoc, bIncludeDesc, sPath, bOverwriteAll)
                If iret = 0 Then
                    ' Saved only when the document was written without error.
                    oDoc.Save(sFilePath)
                Else
                    Debug.Print("Error writing xml")
                End If
                Return iret
            Catch ex As Exception
                sMsg = ex.ToString
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Reads the value of the parameters from the environment variables.<br />
        ''' Only the parameters with the flag: eActive And NotReadEnvironment =0 are regarded.
        ''' </summary>
        ''' <param name="sMsg">OUT: If there was a problem, this string contains the message string.</param>
        ''' <returns>0=Ok, positive 'sMsg contains Message, not an error, negative Error.</returns>
        ''' <remarks></remarks>
        Public Function ReadEnvironment(ByRef sMsg As String, Optional ByVal sNames As String = "", _
            Optional ByVal target As EnvironmentVariableTarget = EnvironmentVariableTarget.Process) As Integer
            Try
                Dim oLp As lParameter = Nothing
                Dim sName As String
                sMsg = ""
                ReadEnvironment = -1
                If sNames.Length > 0 Then
                    Dim olat() As String = Split(sNames, ",")
                    For Each sC As String In olat
                        If ParDic.TryGetValue(sC.Trim, oLp) Then
                            ' The variable name is the parameter's display name, not its key.
                            sName = Environment.GetEnvironmentVariable(oLp.Name, target)
                            If sName IsNot Nothing Then
                                oLp.ValueString = sName
                            End If
                        Else
                            Message("Unknown parameter name: {0}", sC.Trim)
                        End If
                    Next sC
                Else
                    For Each op As KeyValuePair(Of String, lParameter) In ParDic
                        oLp = op.Value
                        If oLp.eActive And ParameterVisibility.NotReadEnvironment Then Continue For
                        sName = Environment.GetEnvironmentVariable(oLp.Name, target)
                        If sName IsNot Nothing Then
                            oLp.ValueString = sName
                        End If
                    Next
                End If
                Return 0
            Catch ex As Exception
                sMsg = ex.ToString
                Return -1
            End Try
        End Function
        ''' <summary>
        ''' Writes the value of the environment variables from the parameters .<br />
        ''' </summary>
        ''' <param name="sMsg">OUT: If there was a problem, this string contains the message string.</param>
        ''' <param name="sNames">IN: optional, list of names of values to be written. Names are comma separated.<br />
        ''' If given, the IN flags are ignored. In names given not in a registered name, 
        ''' the value is ignored.</param>
        ''' <returns>0=Ok, positive 'sMsg contains Message, not an error, negative Error.</returns>
        ''' <remarks></remarks>
        Public Function WriteEnvironment(ByRef sMsg As String, Optional ByRef sNames As String = "", _
                                         Optional ByVal target As EnvironmentVariableTarget = EnvironmentVariableTarget.Process) As Integer
            Try
                Dim oLp As lParameter = Nothing
                WriteEnvironment = -1
                sMsg = ""
                If sNames.Length > 0 Then
                    For Each i As KeyValuePair(Of String, lParameter) In ParDic
                        i.Value.bModifiedl = False
                    Next i
                    Dim olAst() As String = Split(sNames, ",")
                    For Each sC As String In olAst
                        If ParDic.TryGetValue(sC.Trim, oLp) Then
                            oLp.bModifiedl = True
                        Else
                            Message("Unknown Parameter: {0}", sC.Trim)
                        End If
                    Next sC
                Else
                    For Each i As KeyValuePair(Of String, lParameter) In ParDic
                        If i.Value.eActive And ParameterVisibility.NotWriteEnvironment Then
                            i.Value.bModifiedl = False
                        Else
                            i.Value.bModifiedl = True
                        End If
                    Next

                End If
                For Each i As KeyValuePair(Of String, lParameter) In ParDic
                    oLp = i.Value
                    If i.Value.bModifiedl Then
                        ' The default target Process affects only this process and the processes
                        ' it starts.
                        Environment.SetEnvironmentVariable(oLp.Name, oLp.ValueString, target)
                    End If
                Next
                Return 0
            Catch ex As Exception
                sMsg = ex.ToString
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Brings up the configuration Dialog to change the parameters.
        ''' </summary>
        ''' <returns>True if changed.</returns>
        Public Function Edit() As Boolean
            bApplyCalled = False
            If MyForm Is Nothing Then
                MyForm = New frmParameter
                MyForm.MyScparameter = Me
            End If
            ' Guards against showing the dialog twice.
            If MyForm.Visible Then
                Message("Parameter form already displayed")
                Return False
            End If
            SetupListView()
            ' Column 0 starts ascending, so a first click on Name reverses it.
            MyForm.lastColumn = 0
            MyForm.lstParams.ListViewItemSorter = New ListViewItemComparer(MyForm.lastColumn)
            MyForm.ShowDialog()
            ' True only if Apply or OK applied at least one change.
            Return bApplyCalled
        End Function

        Public ReadOnly Property FormPar() As frmParameter
            Get
                ' Created lazily so callers can host the form themselves.
                If MyForm Is Nothing Then
                    MyForm = New frmParameter
                    MyForm.MyScparameter = Me
                End If
                Return MyForm
            End Get
        End Property

        Friend Sub SetupListView()
            ' Rebuilding the list resets bModified and every bModifiedl, so any edit not yet
            ' applied is discarded.
            bModified = False
            MyForm.lstParams.Clear()
            For Each opar As KeyValuePair(Of String, lParameter) In ParDic
                Dim oLp As lParameter = opar.Value
                oLp.bModifiedl = False
                If oLp.eActive And ParameterVisibility.NotEditable Then Continue For
                ' Shows a parameter only when its display name equals its internal name or matches
                ' its key. This excludes entries that are stored under a key different from their
                ' name, so each parameter appears once.
                If oLp.Name = oLp.sInternal Or oLp.Name.ToLower = opar.Key.ToLower Then ' nur hier als volleintrag behandeln
                    oLp.bModifiedl = False
                    Dim li As ListViewItem
                    li = MyForm.lstParams.Items.Add(oLp.Name)
                    li.Name = oLp.Name
                    li.Tag = oLp
                    li.UseItemStyleForSubItems = False
                    oLp.oLVItem = li
                    Dim sValue As String = oLp.ValueString
                    If sValue Is Nothing Then sValue = String.Empty
                    Dim cs1 As ListViewItem.ListViewSubItem = li.SubItems.Add(sValue)

                    Dim sDefault As String = oLp.FormatValue(oLp.Default_Value)
                    Dim litsd As ListViewItem.ListViewSubItem = li.SubItems.Add(sDefault)
                    If TypeOf oLp.oObject Is scInterface Then
                        Dim oi As scInterface = oLp.oObject
                        ' The owner's tag goes with the value cell. UpdateValuesFromForm writes it
                        ' back to the owner when changes are applied.
                        cs1.Tag = oi.CopyTag(oLp.sInternal)
                    Else
                        cs1.Tag = Nothing
                    End If
                    If sValue <> sDefault Then
                        ' Red marks a current value whose text differs from the default text.
                        cs1.ForeColor = Drawing.Color.Red
                    Else
                        cs1.ForeColor = Drawing.Color.Black
                    End If
                    Dim sType As String = ""

                    sType = oLp.Type.Name
                    If Debugger.IsAttached Then
                        sType = sType & " ("
                        If TypeOf oLp Is lParameterTransient Then
                            sType = sType & "transient"
                        ElseIf TypeOf oLp Is lParameterProperty Then
                            sType = sType & "property"
                        ElseIf TypeOf oLp Is lParameterField Then
                            sType = sType & "field"
                        End If
                        sType = sType & ")"
                    End If
                    li.SubItems.Add(sType)
                    If oLp.Comment.Length > 0 Then
                        Dim sComment As String = Translate(oLp.Comment)
                        ' Only the first comment line goes into the row. Further lines become
                        ' extra rows whose Tag is the main item, and whose Name is the main name
                        ' plus an index, which the sorter and EditActualRow depend on.
                        Dim sa() As String = sComment.Replace(vbCr, "").Split(CStr(vbLf))
                        Dim cc As ListViewItem.ListViewSubItem = li.SubItems.Add(sa(0))
                        li.ToolTipText = sComment
                        Dim lit1 As ListViewItem
                        Dim s As String
                        For i As Integer = 1 To sa.Length - 1
                            lit1 = MyForm.lstParams.Items.Add("")
                            lit1.Tag = li
                            lit1.Name = li.Name & CStr(i)
                            lit1.SubItems.Add("")
                            lit1.SubItems.Add("")
                            lit1.SubItems.Add("")
                            s = sa(i)
                            lit1.SubItems.Add(s)
                        Next
                    Else
                        li.SubItems.Add("")
                    End If
                End If
            Next
            With MyForm.lstParams
                .View = View.Details
                .FullRowSelect = True
                .GridLines = True

                .ShowItemToolTips = True
                .Columns.Clear()
                .Columns.Add("Name")
                .Columns.Add("Current Value")
                .Columns.Add("Default Value")
                .Columns.Add("Type")
                .Columns.Add("Description")
                ' Columns 1 and 2 (current and default value) have a fixed width. A width of -2
                ' lets the ListView size the column automatically.
                For i As Integer = 0 To .Columns.Count - 1
                    If i = 1 Or i = 2 Then
                        .Columns(i).Width = 200
                    Else
                        .Columns(i).Width = -2
                    End If
                Next
            End With
        End Sub
        Friend Sub EditActualRow(ByVal bBooleanDirect As Boolean)
            Dim sMsg As String = ""
            Dim oLV As ListViewItem
            If MyForm.lstParams.SelectedItems.Count > 0 Then
                oLV = MyForm.lstParams.SelectedItems(0)
                ' Continuation rows carry a ListViewItem as Tag, so they are not editable.
                If oLV.Tag Is Nothing Then Return
                If Not TypeOf oLV.Tag Is lParameter Then Return
                myLp = CType(oLV.Tag, lParameter)
                If Not myLp.CanWrite Then
                    MyForm.ToolStripStatusLabel1.Text = Translate("Cannot change {0}", myLp.Name)
                    Return
                End If
                ' Owners that implement scInterface edit their own values. Only the return flag is
                ' used here.
                If TypeOf myLp.oObject Is scInterface Then
                    Dim oi As scInterface = myLp.oObject
                    If oi.Edit(myLp.sInternal, oLV) Then
                        bModified = True
                    End If
                    Return
                End If
                If bBooleanDirect Then
                    ' A double-click on a Boolean toggles the text in place. Text starting with
                    ' "t" (any case) becomes "False". The parameter itself is only changed on
                    ' Apply or OK.
                    If myLp.Type.ToString = "System.Boolean" Then ' boolean flag
                        If oLV.SubItems(1).Text.ToLower.StartsWith("t") Then
                            oLV.SubItems(1).Text = "False"
                        Else
                            oLV.SubItems(1).Text = "True"
                        End If
                        If oLV.SubItems(1).Text <> oLV.SubItems(2).Text Then
                            oLV.SubItems(1).ForeColor = Drawing.Color.Red
                        Else
                            oLV.SubItems(1).ForeColor = Drawing.Color.Black
                        End If
                        myLp.bModifiedl = True
                        bModified = True
                        Return
                    End If
                End If
                ' here without a scinterface
                ofrmPEdit = New frmParamsEdit2
                Dim sOldValue As String = oLV.SubItems(1).Text
                Dim sNewValue As String = ""
                ' A negative result is an error shown in the status bar, a positive one is a
                ' changed value, and 0 means unchanged. The Tag is Nothing unless the owner
                ' supplied one.
                Dim iRet As Integer = ofrmPEdit.Edit(sMsg, myLp, oLV.SubItems(1).Text, sNewValue, CType(oLV.SubItems(1).Tag, Sp3dUnit))
                If iRet < 0 Then
                    MyForm.ToolStripStatusLabel1.Text = sMsg
                ElseIf iRet > 0 Then
                    oLV.SubItems(1).Text = sNewValue
                    myLp.bModifiedl = True
                    bModified = True
                End If
                If oLV.SubItems(1).Text <> oLV.SubItems(2).Text Then
                    oLV.SubItems(1).ForeColor = Drawing.Color.Red
                Else
                    oLV.SubItems(1).ForeColor = Drawing.Color.Black
                End If
            End If
        End Sub

        Friend Sub UpdateValuesFromForm()
            Try
                If bModified Then
                    For Each i As KeyValuePair(Of String, lParameter) In ParDic
                        Dim oLp As lParameter = i.Value
                        If oLp.bModifiedl Then
                            ' This makes Edit return True only when at least one changed value was
                            ' applied.
                            bApplyCalled = True
                            ' Writes the list text back through ValueString, so conversion and
                            ' error messages happen at this point. Only rows built by
                            ' SetupListView can have bModifiedl set, so oLVItem is present.
                            Dim sValue As String = oLp.oLVItem.SubItems(1).Text
                            myLp = oLp
                            myLp.ValueString = sValue
                            If myLp.oObject IsNot Nothing AndAlso TypeOf myLp.oObject Is scInterface Then
                                Dim oi As scInterface = myLp.oObject
                                oi.Tag(oLp.sInternal) = oLp.oLVItem.SubItems(1).Tag
                            End If
                        End If
                    Next
                    bModified = False
                End If
            Catch ex As Exception
                Message(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Parses a (numerical) string for a Double value.<br />
        ''' This routine was included because in other languages the Double.Parse routine 
        ''' could expect different decimal separator(s).
        ''' </summary>
        ''' <param name="strText">IN: Text to be parsed.</param>
        ''' <returns>Returns a double with the value of the submitted text.</returns>
        ''' <remarks>If an invalid value is given an error should occur.</remarks>
        Public Shared Function parCGetDouble( _
           ByVal strText As String) As Double
            Dim nsi As System.Globalization.NumberFormatInfo
            nsi = System.Globalization.CultureInfo.InvariantCulture.NumberFormat
            ' Always uses the invariant culture, so "1.5" gives 1.5 on every system. Double.Parse
            ' allows group separators by default, so "1,5" gives 15. Invalid text throws.
            Return Double.Parse(strText, nsi)
        End Function

        ''' <summary>
        ''' Marker stored in session in place of a string that equals the default.
        ''' </summary>
        Private Const mCodeForDefault As String = vbCr & "#§#"
        ''' <summary>
        ''' Chunk size in characters for a single session value.
        ''' </summary>
        Private Const MaxString As Integer = 40000
        Private bModified As Boolean
        Private bApplyCalled As Boolean
        Public Property ProgramName() As String
            Get
                Return mProgramName
            End Get
            Set(ByVal Value As String)
                mProgramName = Value
            End Set
        End Property

        Public Property Flags(Optional ByVal bAll As Boolean = False) As String
            Get
                Dim bValue As Boolean
                Dim oLp As lParameter
                Dim sb As New System.Text.StringBuilder
                For Each i As KeyValuePair(Of String, lParameter) In ParDic
                    oLp = i.Value
                    If oLp.Type.ToString = "System.Boolean" Then
                        bValue = CBool(Me(oLp.Name))
                        If sb.Length > 0 Then sb.Append(",")
                        ' False flags are written with a minus sign, since the setter gives a bare
                        ' name the sign before it. For example, a=True and b=False give "+a,-b".
                        If bValue Then
                            sb.Append("+")
                        Else
                            sb.Append("-")
                        End If
                        sb.Append(oLp.Name)
                    End If
                Next
                Return sb.ToString
            End Get
            Set(ByVal value As String)
                Dim bValue As Boolean = True
                Dim sName As String
                Dim sa() As String = Split(value, ",")
                ' An entry without a sign reuses the sign of the previous entry, and the first one
                ' defaults to True. For example, "-a,b,+c" sets a=False, b=False and c=True.
                For i As Integer = LBound(sa) To UBound(sa)
                    If Strings.Left(sa(i), 1) = "-" Then
                        bValue = False
                        sName = sa(i).Substring(1)
                    ElseIf Strings.Left(sa(i), 1) = "+" Then
                        bValue = True
                        sName = sa(i).Substring(1)
                    Else
                        sName = sa(i)
                    End If
                    Flag(sName) = bValue
                Next
            End Set
        End Property

        Public Property Flag(ByVal Name As String) As Boolean
            Get
                Dim oLp As lParameter = Nothing
                If NamesCaseInsensitive Then Name = Name.ToLower
                If ParDic.TryGetValue(Name, oLp) Then
                    ' Only Boolean parameters count as flags.
                    If oLp.Type.ToString = "System.Boolean" Then Return CBool(oLp.Value)
                    Message("Not a boolean parameter: {0}", Name)
                Else
                    Message("Unknown parameter: {0}", Name)
                End If
                Return False
            End Get
            Set(ByVal value As Boolean)
                Dim oLp As lParameter = Nothing
                If NamesCaseInsensitive Then Name = Name.ToLower
                If ParDic.TryGetValue(Name, oLp) Then
                    If oLp.Type.ToString = "System.Boolean" Then
                        oLp.Value = value
                    Else
                        Message("Not a boolean parameter: {0}", Name)
                    End If
                Else
                    Message("Unknown parameter: {0}", Name)
                End If
            End Set
        End Property

        ''' <summary>
        ''' WithEvents only hears the lParameter currently held in myLp. This is why Add,
        ''' SetDefaults, AddComment, the Value property and UpdateValuesFromForm assign myLp before
        ''' they call ValueString or CheckDefault. Messages from any other parameter are not
        ''' forwarded.
        ''' </summary>
        Private Sub myLp_Message(ByVal sText As String, ByVal p1 As String, ByVal p2 As String, ByVal p3 As String) Handles myLp.Message
            Message(sText, p1, p2, p3)
        End Sub

        Private Sub ofrmPEdit_Message(ByVal sText As String, ByVal p1 As String) Handles ofrmPEdit.Message
            Message(sText, p1)
        End Sub

        ''' <summary>
        ''' Gets a defined value from an XmlNode.
        ''' </summary>
        ''' <param name="oNode">IN: The (xml) Node to get the value.</param>
        ''' <param name="sName">IN: The name of the attribute.</param>
        ''' <param name="sDefault">IN: Default value, if attribute not found.</param>
        ''' <returns>Returns the attributes string value.</returns>
        ''' <remarks></remarks>
        Public Shared Function getxmlAttribute(ByVal oNode As System.Xml.XmlNode, ByVal sName As String, ByVal sDefault As String) As String
            Try
                ' The default is also returned when the node has no attributes and the access
                ' throws.
                Dim oAt As System.Xml.XmlAttribute = oNode.Attributes.GetNamedItem(sName)
                If oAt Is Nothing Then Return sDefault
                Return oAt.Value
            Catch ex As Exception
            End Try
            Return sDefault
        End Function

        Public Sub SaveConfig()
            Dim sMsg As String = ""
            ' Files are written from the parameter values, not from the list text, so unapplied
            ' edits would be lost silently.
            If bModified Then
                System.Windows.Forms.MessageBox.Show("Some Properties are changed." & vbCrLf & "Press Apply before calling 'Save'.", _
                                                     ProgramName, MessageBoxButtons.OK)
                Exit Sub
            End If
            With New System.Windows.Forms.SaveFileDialog
                .Filter = "XML Files(*.xml)|*.xml|All Files(*.*)|*.*"
                .FilterIndex = 1
                .InitialDirectory = My.Application.Info.DirectoryPath
                .Title = "Select File to Store Parameters"

                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    Dim sFilepath As String = .FileName

                    ' Written with Default and Description attributes included.
                    If Not WriteXMLFile(sMsg, sFilepath, True, "Configuration/Parameters") = 0 Then
                        MyForm.ToolStripStatusLabel1.Text = sMsg
                    End If
                End If
            End With
        End Sub
        Public Shared Function GetObjectByGuid(ByVal sOID As String, Optional ByRef sMsg As String = "") As Ingr.SP3D.Common.Middle.BusinessObject
            Try
                ' Ask the Site Manager for the Sites managed by this Administration instance.
                sMsg = ""
                Dim Model As Ingr.SP3D.Common.Middle.Services.Model = Nothing
                Dim Plant As Ingr.SP3D.Common.Middle.Services.Plant = Nothing
                Dim Site As Ingr.SP3D.Common.Middle.Services.Site = Nothing
                Dim oMgr As Ingr.SP3D.Common.Middle.Services.SiteManager = Ingr.SP3D.Common.Middle.Services.MiddleServiceProvider.SiteMgr

                Site = oMgr.Sites(0)
                Plant = oMgr.ActiveSite.ActivePlant

                Dim oBOMk As Ingr.SP3D.Common.Middle.Services.BOMoniker = Nothing
                Model = Plant.PlantModel
                Dim MC As Ingr.SP3D.Common.Middle.Services.SP3DConnection = Model
                oBOMk = MC.GetBOMonikerFromDbIdentifier(sOID)
                Dim ofoundObj As Ingr.SP3D.Common.Middle.BusinessObject = MC.WrapSP3DBO(oBOMk)
                ' ToString on the wrapper is used as a probe. If it throws, the identifier is not
                ' in the model, and it is looked up again in the catalog.
                Try
                    Dim sS As String = ofoundObj.ToString
                Catch ex As Exception
                    MC = Plant.PlantCatalog
                    oBOMk = MC.GetBOMonikerFromDbIdentifier(sOID)
                    ofoundObj = MC.WrapSP3DBO(oBOMk)
                End Try
                Try
                    Dim sS As String = ofoundObj.ToString
                Catch ex As Exception
                    ' Nothing is returned with the message when the identifier is found in neither
                    ' the model nor the catalog.
                    sMsg = ex.Message
                    Return Nothing
                End Try
                Return ofoundObj
            Catch ex As Exception
                sMsg = ex.Message

                Return Nothing
            End Try
        End Function

#Region "IDisposable Support"
        Private disposedValue As Boolean ' Zur Erkennung überflüssiger Aufrufe

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                End If
                ' The form is disposed only here, because closing it only hides it.
                If Not Me.MyForm Is Nothing Then
                    MyForm.Dispose()
                    MyForm = Nothing
                End If
            End If
            Me.disposedValue = True
        End Sub


        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean)Bereinigungscode ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region
    End Class

    ''' <summary>
    ''' Compares the rows of the parameter list by a column.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ListViewItemComparer
        Implements IComparer

        Private col As Integer
        Private bAscending As Boolean

        Public Sub New()
            col = 0
            bAscending = True
        End Sub

        Public Sub New(ByVal column As Integer)
            col = column
            bAscending = True
        End Sub

        ''' <summary>
        ''' Continuation rows, whose Tag is the main ListViewItem, are compared by the main row's
        ''' column text. Each row appends its own Name, so a main row "Tol" with value "5" gives
        ''' "5Tol", and its continuation rows give "5Tol1", "5Tol2". They stay directly below the
        ''' main row when ascending. Descending reverses the result, so they sort above it.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Try
                Dim oTag As Object = CType(x, ListViewItem).Tag
                Dim sName As String = ""
                If TypeOf oTag Is ListViewItem Then
                    sName = CStr(x.Name)
                    x = oTag
                Else
                    sName = CStr(x.name)
                End If
                Dim sX As String
                If CType(x, ListViewItem).SubItems.Count > col Then
                    sX = CType(x, ListViewItem).SubItems(col).Text
                Else
                    sX = ""
                End If
                sX = sX & sName
                oTag = CType(y, ListViewItem).Tag
                If TypeOf oTag Is ListViewItem Then
                    sName = CStr(y.Name)
                    y = oTag
                Else
                    sName = CStr(y.name)
                End If
                Dim sY As String
                If CType(y, ListViewItem).SubItems.Count > col Then
                    sY = CType(y, ListViewItem).SubItems(col).Text
                Else
                    sY = ""
                End If
                sY = sY & sName
                ' A culture-sensitive text comparison, so numbers sort as text: "10" comes before
                ' "9".
                Dim iResult As Integer = String.Compare(sX, sY)
                If Not bAscending Then iResult = -iResult
                Return iResult
            Catch ex As Exception
                Debug.Print("error")
                Return 0
            End Try
        End Function

        Public Property Ascending() As Boolean
            Get
                Return bAscending
            End Get
            Set(ByVal value As Boolean)
                bAscending = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Visibility of a parameter for the different operations.
    ''' </summary>
    ''' <remarks></remarks>
    <Flags()> _
    Public Enum ParameterVisibility As Integer
        Always = 0
        NotEditable = 1
        NotWriteSession = 2
        NotWriteFile = 4
        NotWriteEnvironment = 8
        NotReadSession = 16
        NotReadFile = 32
        NotReadEnvironment = 64
        ''' <summary>
        ''' 127 sets every flag bit (1+2+4+8+16+32+64), so it excludes a parameter from every
        ''' operation. Tests use And with a single bit.
        ''' </summary>
        InVisible = 127
    End Enum

    ''' <summary>
    ''' Owners implementing this interface take over checking, formatting, editing, tags and XML
    ''' handling for their parameters, keyed by internal name.
    ''' </summary>
    Public Interface scInterface
        Function TestValue(ByVal sInternal As String, ByVal sValue As String, ByRef sMsg As String, ByRef dValue As Double) As Boolean
        Sub CheckDefault(ByVal sInternal As String, ByVal oLP As lParameter)
        Function FormatValue(ByVal sInternal As String, ByVal oValue As Object) As String
        Default Property ValueString(ByVal sInternal As String) As String
        Property Parametervalue(ByVal sInternal As String) As lParameter
        Sub WriteXmlNode(ByVal sInternal As String, ByVal oNode1 As System.Xml.XmlNode)
        Sub GetXmlNode(ByVal sInternal As String, ByVal oNode As System.Xml.XmlNode)
        Function Edit(ByVal sInternal As String, ByVal oItem As Windows.Forms.ListViewItem) As Boolean
        Property Tag(ByVal sInternal As String) As Object
        Function CopyTag(ByVal sInternal As String) As Object
    End Interface
End Class
