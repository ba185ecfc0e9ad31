' Reads a line-based support description file, turns its part and object lists into catalog parts,
' and places them as components of an existing design support, showing progress in a Windows Forms
' tree node. The constructor parses the file by passing each line to the FinAction subclass
' registered for its first token, where it is collected into one kind of record. It then finds the
' support by the OBID that the file, or the test list, provides. CreateParts must be called
' afterwards: it writes header data onto the support, maps each PART type to a catalog name
' through createPartName, and calls PlaceComponent once per OBJECT record. PlaceComponent adds the
' component, moves a named port onto the computed insertion point and rotates the component about
' port origins, while Status and Msg carry the outcome.
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.ReferenceData.Middle
Imports Ingr.SP3D.ReferenceData.Middle.Services
Imports Ingr.SP3D.Support.Middle
Imports Ingr.SP3D.Structure.Middle
Imports System.Collections.ObjectModel

''' <summary>
''' Each instance owns its own parse results, but CurrentSection, TestIndex and TestObidList are
''' Shared, so they carry over from one file to the next; a BEGIN line in one file leaves
''' CurrentSection set at the start of the next file.
''' </summary>
Public Class FinFile

    ''' <summary>
    ''' Comma-separated OBIDs from gParameters.TestSupports, split once on first use and then handed
    ''' out in order to files whose own SUPPORTOBID is missing or empty.
    ''' </summary>
    Private Shared TestObidList As String()
    ''' <summary>
    ''' Position of the next unused entry in TestObidList; -1 means the list has not been split yet.
    ''' Because it is Public and Shared, setting it back to -1 makes the next file read TestSupports
    ''' again and start over.
    ''' </summary>
    Public Shared TestIndex As Integer = -1

    ''' <summary>
    ''' Base handler for one kind of line. Its Add does nothing, which is how END lines are accepted
    ''' and ignored. Subclasses receive the whole trimmed line, key included, with any text after
    ''' the last "//" already removed.
    ''' </summary>
    Private Class FinAction
        Public Overridable Sub Add(ByVal s As String)

        End Sub
    End Class

    ''' <summary>
    ''' Maps the first token of a line to its handler. SetupFinKeys builds it once, and ReadFIN
    ''' consults it for every line; several keys share one handler instance so that their lines end
    ''' up in one list.
    ''' </summary>
    Private dicFinKeys As Dictionary(Of String, FinAction) = Nothing

    ''' <summary>
    ''' Separator used with RemoveEmptyEntries, so runs of spaces between tokens produce no empty
    ''' entries.
    ''' </summary>
    Shared Sep = New Char() {" "c}
    ''' <summary>
    ''' Name of the section opened by the most recent BEGIN line. COUNT, DATA and the
    ''' additional-data handlers read it to decide where a line belongs, so the file must put BEGIN
    ''' before those lines.
    ''' </summary>
    Shared CurrentSection As String = ""

    ''' <summary>
    ''' Outcome of loading and placing; the Status setter maps each value to a node colour through
    ''' currentColor.
    ''' </summary>
    Public Enum FINStatus
        FileNotValid
        FileValid
        SupportFound
        ComponentsPlaced
        ComponentsPlaceInError
    End Enum

    Private Class FinActionBegin
        Inherits FinAction
        ''' <summary>
        ''' Takes the second token as the current section, so "BEGIN PARTS-LIST" sets CurrentSection
        ''' to PARTS-LIST. A BEGIN with no name throws, which ends the read in ReadFIN's handler.
        ''' </summary>
        Public Overrides Sub Add(ByVal s As String)
            Dim asRet() As String = s.Split(Sep, StringSplitOptions.RemoveEmptyEntries)
            CurrentSection = asRet(1)

        End Sub
    End Class

    ''' <summary>
    ''' Stores the second token of a COUNT line as the expected size of the list that the current
    ''' section names; after "BEGIN CAD-OBJECTS-LIST", the line "COUNT 4" sets CountObjects to 4. A
    ''' count in any other section is dropped. Each count stays -1 until set, and CreateParts only
    ''' logs a mismatch against the collected lists.
    ''' </summary>
    Private Class FinActionCount
        Inherits FinAction
        Public CountParts As Integer = -1
        Public CountObjects As Integer = -1
        Public CountCadData As Integer = -1
        Public Overrides Sub Add(ByVal s As String)
            Dim asRet() As String = s.Split(Sep, StringSplitOptions.RemoveEmptyEntries)
            ' CInt throws for a missing or non-numeric count, which aborts reading and records the
            ' line number in Msg.
            Dim iCount As Integer = CInt(asRet(1))
            Select Case CurrentSection
                Case "PARTS-LIST"
                    CountParts = iCount
                Case "CAD-OBJECTS-LIST"
                    CountObjects = iCount
                Case "CAD-DATA-LIST"
                    CountCadData = iCount
            End Select

        End Sub
    End Class

    ''' <summary>
    ''' Kept as a field so that CreateParts can read the collected counts after parsing; the same
    ''' holds for the other handler fields below.
    ''' </summary>
    Private oFinActionCount As New FinActionCount

    ''' <summary>
    ''' Collects every PART line unchanged, in file order and regardless of section. CreateParts
    ''' later splits each one at the first space and then at semicolons.
    ''' </summary>
    Private Class FinActionPart
        Inherits FinAction
        Public PartList As New Collection(Of String)
        Public Overrides Sub Add(ByVal s As String)
            PartList.Add(s)
        End Sub
    End Class
    Private oFinActionPart As New FinActionPart

    ''' <summary>
    ''' Ignores END lines; a section ends only when the next BEGIN overwrites CurrentSection.
    ''' </summary>
    Private Class FinActionEnd
        Inherits FinAction
    End Class

    ''' <summary>
    ''' One placement record parsed from an OBJECT line. Before and After link it to its neighbours
    ''' in file order, so placement rules can look at the adjacent part types.
    ''' </summary>
    Private Class myCatObject
        Public Teilnummer As Integer
        Public BauteilKenner As Integer
        Public TeilInStrang As Integer
        Public Rotation As Double
        Public Querx As Double
        Public Query As Double
        Public Height As Double
        Public Einbaumass As Double
        Public Before As myCatObject
        Public After As myCatObject
        ''' <summary>
        ''' Substring(6) drops the first six characters, which is the length of the OBJECT key, and
        ''' the rest is split at semicolons into eight fields. For example "OBJECT 1; 2; 3; 90; 100;
        ''' 200; 300; 50" gives Teilnummer 1, BauteilKenner 2, TeilInStrang 3, Rotation 90 times
        ''' RADIANSPERGRAD, and the four lengths 100, 200, 300 and 50 each times METERPERMM. Numbers
        ''' are read with the invariant culture, so a dot is the decimal separator.
        ''' </summary>
        Public Sub New(ByVal sIn As String)
            Try
                Dim s() As String = sIn.Substring(6).Split(New Char() {";"c})
                Teilnummer = CInt(s(0).Trim())
                BauteilKenner = CInt(s(1).Trim())
                TeilInStrang = CInt(s(2).Trim())
                Rotation = RADIANSPERGRAD * Double.Parse(s(3), Globalization.CultureInfo.InvariantCulture.NumberFormat)
                Querx = METERPERMM * Double.Parse(s(4), Globalization.CultureInfo.InvariantCulture.NumberFormat)
                Query = METERPERMM * Double.Parse(s(5), Globalization.CultureInfo.InvariantCulture.NumberFormat)
                Height = METERPERMM * Double.Parse(s(6), Globalization.CultureInfo.InvariantCulture.NumberFormat)
                Einbaumass = METERPERMM * Double.Parse(s(7), Globalization.CultureInfo.InvariantCulture.NumberFormat)
                Before = Nothing
                After = Nothing
            Catch ex As Exception
                gFrmLog.ExceptionHandler(ex, "")
            End Try
        End Sub
        ''' <summary>
        ''' Returns the header (the three-letter type prefix produced by createPartName) of the next
        ''' object's part, found through that object's TeilInStrang. It returns "" for the last
        ''' object, for an unknown part number, and for parts whose catalog lookup failed, because
        ''' their placeholder header is "".
        ''' </summary>
        Public Function NextTyp(ByVal dicParts As Dictionary(Of String, FinFile.MyPartInfo)) As String
            Dim RetVal As String = ""
            If Not After Is Nothing Then
                Dim oPart As FinFile.MyPartInfo = Nothing
                If (dicParts.TryGetValue(CStr(After.TeilInStrang), oPart)) Then
                    RetVal = oPart.mHeader
                End If
            End If
            Return RetVal
        End Function
        ''' <summary>
        ''' Mirror of NextTyp for the preceding object; returns "" for the first object in the file.
        ''' </summary>
        Public Function PreviousTyp(ByVal dicParts As Dictionary(Of String, FinFile.MyPartInfo)) As String
            Dim RetVal As String = ""
            If Not Before Is Nothing Then
                Dim oPart As FinFile.MyPartInfo = Nothing
                If (dicParts.TryGetValue(CStr(Before.TeilInStrang), oPart)) Then
                    RetVal = oPart.mHeader
                End If
            End If
            Return RetVal
        End Function
    End Class

    ''' <summary>
    ''' Builds the object list in file order and links each new object behind the previous one,
    ''' forming one doubly linked chain across the whole file.
    ''' </summary>
    Private Class FinActionObject
        Inherits FinAction
        Public ObjectList As New Collection(Of myCatObject)
        Private LastObject As myCatObject = Nothing
        Public Overrides Sub Add(ByVal s As String)
            Dim myObj As New myCatObject(s)
            ObjectList.Add(myObj)
            If Not LastObject Is Nothing Then
                myObj.Before = LastObject
                LastObject.After = myObj
            End If
            LastObject = myObj
        End Sub
    End Class
    Private oFinActionObject As New FinActionObject

    ''' <summary>
    ''' Keeps DATA lines only while the current section is CAD-DATA-LIST; DATA lines in other
    ''' sections are dropped.
    ''' </summary>
    Private Class FinActionCadData
        Inherits FinAction
        Public CadDataList As New Collection(Of String)
        Public Overrides Sub Add(ByVal s As String)
            Select Case CurrentSection
                Case "CAD-DATA-LIST"
                    CadDataList.Add(s)
            End Select
        End Sub
    End Class
    Private oFinActionCadData As New FinActionCadData

    ''' <summary>
    ''' Keeps the second token of a SUPPORTOBID line, or "" when the line has no value; a later
    ''' SUPPORTOBID line overwrites an earlier one. Nothing means no such line was read, and both
    ''' Nothing and "" let the constructor fall back to the test list.
    ''' </summary>
    Private Class FinActionSupportObid
        Inherits FinAction
        Public mObid As String = Nothing
        Public Overrides Sub Add(ByVal s As String)
            Dim asRet() As String = s.Split(Sep, StringSplitOptions.RemoveEmptyEntries)
            If asRet.Length > 1 Then
                mObid = asRet(1)
            Else
                mObid = ""
            End If
        End Sub
    End Class
    Private oFinActionSupportObid As New FinActionSupportObid

    ''' <summary>
    ''' Collects spring data lines (FH_TYP, HOT, TRAVEL and the other keys mapped to it) found in
    ''' the ASSEMBLY-DATA or LOAD-DATA sections; PlaceComponent copies them onto spring components.
    ''' </summary>
    Private Class FinActionAddData
        Inherits FinAction
        Public AddDataList As New Collection(Of String)
        Public Overrides Sub Add(ByVal s As String)
            Select Case CurrentSection
                Case "ASSEMBLY-DATA", "LOAD-DATA"
                    AddDataList.Add(s)
            End Select
        End Sub
    End Class
    Private oFinActionAddData As New FinActionAddData

    ''' <summary>
    ''' Collects the lines that CreateParts writes as support properties, but only from the
    ''' REQUIRED-DATA, ASSEMBLY-DATA and PIPE-DATA sections.
    ''' </summary>
    Private Class FinActionLKData
        Inherits FinAction
        Public LKDataList As New Collection(Of String)
        Public Overrides Sub Add(ByVal s As String)
            Select Case CurrentSection
                Case "REQUIRED-DATA", "ASSEMBLY-DATA", "PIPE-DATA"
                    LKDataList.Add(s)
            End Select
        End Sub
    End Class
    Private oFinActionLKData As New FinActionLKData

    ''' <summary>
    ''' Catalog result for one PART line. mHeader is the three-letter type prefix that
    ''' PlaceComponent switches on. count starts as the quantity from the file and drops by one for
    ''' each placed object. mPartName2 and mPart2 hold the optional second catalog part for FSG, SSB
    ''' and SSG types.
    ''' </summary>
    Private Class MyPartInfo
        Public mPartName As String
        Public mHeader As String
        Public mPart As Part
        Public count As Integer
        Public mPartName2 As String
        Public mPart2 As Part
        Public Sub New(ByVal sPartName As String, ByVal sHeader As String, ByVal oPart As Part, ByVal sCount As String)
            mPartName = sPartName
            mHeader = sHeader
            mPart = oPart
            ' Integer.Parse throws on a non-numeric quantity; inside CreateParts that ends the
            ' whole placement run in its error handler.
            count = Integer.Parse(sCount)
        End Sub
    End Class

    ''' <summary>
    ''' Colour shown on mNode for the current Status; Case Else applies only to an integer cast to
    ''' FINStatus outside the declared values.
    ''' </summary>
    Private ReadOnly Property currentColor As Drawing.Color
        Get
            Select Case Status
                Case FinFile.FINStatus.FileNotValid
                    Return Drawing.Color.Red
                Case FinFile.FINStatus.FileValid
                    Return Drawing.Color.Black
                Case FinFile.FINStatus.SupportFound
                    Return Drawing.Color.Blue
                Case FinFile.FINStatus.ComponentsPlaced
                    Return Drawing.Color.Green
                Case FinFile.FINStatus.ComponentsPlaceInError
                    Return Drawing.Color.DarkRed
                Case Else
                    Return Drawing.Color.Yellow
            End Select

        End Get
    End Property

    ''' <summary>
    ''' Tree node for this file. It must be set before Support or Status is assigned, because both
    ''' setters write to it.
    ''' </summary>
    Public mNode As System.Windows.Forms.TreeNode

    Private mSupport As DesignSupport = Nothing
    ''' <summary>
    ''' Child of mNode that names the support. It is kept so it can be removed when Support changes,
    ''' and re-added after CreateParts clears the children.
    ''' </summary>
    Private SupportNode As System.Windows.Forms.TreeNode = Nothing
    ''' <summary>
    ''' Assigning this replaces the child node that names the support. A DesignSupport is stored and
    ''' listed, and Nothing clears the support. Any other object only removes the node and leaves
    ''' mSupport as it was.
    ''' </summary>
    Public Property Support As BusinessObject
        Get
            Return mSupport
        End Get
        Set(value As BusinessObject)
            If Not SupportNode Is Nothing Then
                SupportNode.Remove()
                SupportNode = Nothing
            End If
            If value Is Nothing Then
                mSupport = Nothing
            ElseIf TypeOf value Is DesignSupport Then
                mSupport = CType(value, DesignSupport)
                SupportNode = mNode.Nodes.Add("Support: " & mSupport.ToString())
                ' When enabled, the support is renamed to the file name without folder and
                ' extension (a file S-100.fin gives S-100), and the change is committed at once; a
                ' failure is only logged.
                If (gParameters.SupportGetStkFileName) Then
                    Dim name = System.IO.Path.GetFileNameWithoutExtension(FullFileName)
                    If (name <> mSupport.ToString()) Then
                        Try
                            mSupport.SetUserDefinedName(name)
                            Ingr.SP3D.Common.Client.Services.ClientServiceProvider.TransactionMgr.Commit("Change Support Name")
                        Catch ex As Exception
                            gFrmLog.ExceptionHandler(ex, "")
                        End Try
                    End If
                End If
            End If
        End Set
    End Property

    Private mStatus As FINStatus
    ''' <summary>
    ''' Last error or information text. ReadFIN, the constructor and CreateParts overwrite it, and
    ''' it stays "" while nothing has been reported.
    ''' </summary>
    Public Msg As String = ""

    ''' <summary>
    ''' Assigning Status immediately recolours mNode, so the tree reflects each state change.
    ''' </summary>
    Public Property Status As FINStatus
        Get
            Return mStatus
        End Get
        Set(value As FINStatus)
            mStatus = value
            mNode.ForeColor = currentColor
        End Set
    End Property

    ''' <summary>
    ''' Full path of the source file; it also supplies the support name and the ThirdPartySupName
    ''' property.
    ''' </summary>
    Public FullFileName As String
    ''' <summary>
    ''' Order matters: mNode must be set before Support is assigned, and SetupFinKeys must run
    ''' before ReadFIN, which looks up every key in dicFinKeys.
    ''' </summary>
    Public Sub New(oNo As System.Windows.Forms.TreeNode, fName As String)
        mNode = oNo
        FullFileName = fName
        SetupFinKeys()
        ReadFIN(fName)
        ' Test fallback: when the file has no OBID and TestSupports is non-empty, such as "a,b",
        ' the first such file gets a and the second gets b. Later files get none, because
        ' TestIndex has run past the end of the list.
        If oFinActionSupportObid.mObid Is Nothing OrElse oFinActionSupportObid.mObid.Length = 0 Then
            If gParameters.TestSupports.Length > 0 Then
                If TestIndex < 0 Then
                    TestObidList = gParameters.TestSupports.Split(","c)
                    TestIndex = 0
                End If
                If TestIndex < TestObidList.Length Then
                    oFinActionSupportObid.mObid = TestObidList(TestIndex)
                    TestIndex += 1
                End If
            End If
        End If
        ' If the lookup throws, Msg names the OBID and Support is cleared. Whether a support that
        ' is missing without an exception gets reported depends on GetObjectByGuid, which also
        ' receives Msg.
        If Not oFinActionSupportObid.mObid Is Nothing AndAlso oFinActionSupportObid.mObid.Length > 0 Then
            Try
                Support = FrmParameter.ScParameter.GetObjectByGuid(oFinActionSupportObid.mObid, Msg)
            Catch ex As Exception
                Msg = gFrmLog.Output("Support OBID: " & oFinActionSupportObid.mObid & " not found in model.", FrmLog.ErrorStates.ES_Error, "")
                Support = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Registers the handler for every recognised key. The guard makes a second call keep the
    ''' existing dictionary instead of failing on duplicate keys. Keys match exactly and
    ''' case-sensitively, and ReadFIN skips any line whose first token is not listed here.
    ''' </summary>
    Public Sub SetupFinKeys()
        Try
            If dicFinKeys Is Nothing Then
                dicFinKeys = New Dictionary(Of String, FinAction)
                dicFinKeys.Add("BEGIN", New FinActionBegin)
                dicFinKeys.Add("COUNT", oFinActionCount)
                dicFinKeys.Add("PART", oFinActionPart)
                dicFinKeys.Add("END", New FinActionEnd)
                dicFinKeys.Add("OBJECT", oFinActionObject)
                dicFinKeys.Add("DATA", oFinActionCadData)
                dicFinKeys.Add("SUPPORTOBID", oFinActionSupportObid)
                ' All spring keys share one FinActionAddData instance, so their lines keep their
                ' file order in a single list.
                dicFinKeys.Add("FH_TYP", oFinActionAddData)
                dicFinKeys.Add("HOT", oFinActionAddData)
                dicFinKeys.Add("COLD", oFinActionAddData)
                dicFinKeys.Add("TRAVEL", oFinActionAddData)
                dicFinKeys.Add("DEVIATION", oFinActionAddData)
                dicFinKeys.Add("EXCESSTRAVUP", oFinActionAddData)
                dicFinKeys.Add("EXCESSTRAVDN", oFinActionAddData)
                dicFinKeys.Add("BLOCKPOS", oFinActionAddData)
                ' These keys share the FinActionLKData instance; CreateParts later uses each key
                ' as the property name on the support.
                dicFinKeys.Add("RH_TYP", oFinActionLKData)
                dicFinKeys.Add("LK_TYP", oFinActionLKData)
                dicFinKeys.Add("LK_NUM", oFinActionLKData)
                dicFinKeys.Add("DISTANCE", oFinActionLKData)
                dicFinKeys.Add("LOAD_TYPE", oFinActionLKData)
                dicFinKeys.Add("SPRINGRATE_G", oFinActionLKData)
                dicFinKeys.Add("FORCE_NORMAL", oFinActionLKData)
                dicFinKeys.Add("FORCE_ALL", oFinActionLKData)
                dicFinKeys.Add("Z_STATLOAD", oFinActionLKData)
                dicFinKeys.Add("DYNFORCE", oFinActionLKData)
                dicFinKeys.Add("MOV_NORMAL", oFinActionLKData)
                dicFinKeys.Add("MOV_ALL", oFinActionLKData)
                dicFinKeys.Add("MOV_HANGER", oFinActionLKData)
                dicFinKeys.Add("Z_TEST_LOAD", oFinActionLKData)
                dicFinKeys.Add("VERTIKALDIR_UP", oFinActionLKData)
            End If

        Catch ex As Exception
            gFrmLog.ExceptionHandler(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the file line by line. Each line is trimmed, cut at the last "//", skipped if empty,
    ''' and passed whole to the handler registered for its first space-delimited token; for example
    ''' "COUNT 3 // parts" becomes "COUNT 3" and goes to FinActionCount. Any exception stops the
    ''' read and puts the number of the line reached into Msg.
    ''' </summary>
    Private Sub ReadFIN(ByVal fName As String)
        Dim iReadCount As Integer = 0
        Dim s As String
        Dim oFinAction As FinAction
        Dim iNo As Integer
        Try

            ' A missing file only sets Msg. The lists stay empty, and the constructor may still
            ' find a support through the test list.
            If Not System.IO.File.Exists(fName) Then
                Msg = "File not found: " & fName
                Exit Sub
            End If

            Using mReader As New System.IO.StreamReader(fName)
                s = mReader.ReadLine

                While Not s Is Nothing
                    iReadCount += 1
                    s = s.Trim()
                    ' The last "//" is used, so in a line with two of them the text before the
                    ' second one is kept.
                    iNo = s.LastIndexOf("//")
                    If iNo >= 0 Then
                        s = s.Substring(0, iNo)
                    End If
                    If s.Length = 0 Then
                        GoTo nextLine
                    End If
                    iNo = s.IndexOf(" ")
                    Dim sKey As String
                    If iNo < 0 Then
                        sKey = s
                    Else
                        sKey = s.Substring(0, iNo)
                    End If
                    oFinAction = Nothing
                    If (dicFinKeys.TryGetValue(sKey, oFinAction)) Then
                        oFinAction.Add(s)
                    End If
nextLine:
                    s = mReader.ReadLine

                End While
            End Using

            ' When this runs from the constructor, Support has not been assigned yet, so this text
            ' is set whenever no earlier message exists; the constructor may replace it later.
            If Msg.Length = 0 And Support Is Nothing Then
                Msg = "No Support information found."
            End If

        Catch ex As Exception
            ' iReadCount counts from 1 and includes skipped lines, so it matches the physical line
            ' number in the file.
            Msg = "Line nr " & CStr(iReadCount) & ": " & gFrmLog.ExceptionHandler(ex, "Line nr: " & CStr(iReadCount))
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Builds the catalog part name from a PART type string. Header returns the first three
    ''' characters, which must exist. The rule for each header rearranges separators and suffixes;
    ''' then hyphens become underscores (except in HZ*, FSN and FSD names) and "WZN_" is prefixed
    ''' (except for FSN and FSD). sParts receives a second name only for FSG, SSB and SSG. For
    ''' unsupported headers sMsg is filled. Several rules index split results directly, so input
    ''' with too few separators throws to the caller's handler.
    ''' </summary>
    Private Function createPartName(ByVal sIn As String, ByRef Header As String, ByRef sMsg As String, ByRef sParts As String, ByVal sCatData As String) As String
        Header = sIn.Substring(0, 3)
        Select Case Header
            ' Cuts at the last hyphen and turns spaces into hyphens: "ZLK 12 3-45" becomes
            ' "ZLK-12-3" and finally "WZN_ZLK_12_3".
            Case "ZLK", "ZLN", "ZGM", "ZHM", "ZLM", "ZMM", "ZOM", "ZSM", "ZGW", "ZPK"
                Dim iNo As Integer = sIn.LastIndexOf("-")
                If iNo > 0 Then
                    sIn = sIn.Substring(0, iNo)
                End If
                sIn = sIn.Replace(" ", "-")
            ' Cuts at the last dot and turns spaces into hyphens; for HZV and HZS a trailing "-37"
            ' is also dropped. For example "HZS 120-37.5" becomes "HZS-120-37", then "HZS-120",
            ' and the result "WZN_HZS-120" keeps its hyphens.
            Case "HZN", "HZV", "HZS"
                Dim iNo As Integer = sIn.LastIndexOf(".")
                If iNo > 0 Then
                    sIn = sIn.Substring(0, iNo)
                End If
                sIn = sIn.Replace(" ", "-")
                Dim s As String = sIn.Substring(sIn.LastIndexOf("-") + 1)
                If Not Header = "HZN" And s = "37" Then
                    sIn = sIn.Substring(0, sIn.LastIndexOf("-"))
                End If
            Case "MBW"
                Dim iNo As Integer = sIn.LastIndexOf("-")
                If iNo > 0 Then
                    sIn = sIn.Substring(0, iNo)
                End If
                sIn = sIn.Replace(" ", "-")
            Case "MBS"
                Dim iNo As Integer = sIn.LastIndexOf("-")
                If iNo > 0 Then
                    sIn = sIn.Substring(0, iNo)
                End If
                sIn = sIn.Replace(" ", "-")
            ' These cut at the first dot rather than the last, so everything after the first dot
            ' is dropped.
            Case "KSP", "KHS", "KVS", "KSR"
                Dim iNo As Integer = sIn.IndexOf(".")
                If iNo > 0 Then
                    sIn = sIn.Substring(0, iNo)
                End If
                sIn = sIn.Replace(" ", "-")
            ' Also drops a zero at index 4: "KHD 012.3" becomes "KHD-012", then "KHD-12", and
            ' finally "WZN_KHD_12".
            Case "KHD", "ZRM", "KVD"
                Dim ino As Integer = sIn.IndexOf(".")
                If ino > 0 Then
                    sIn = sIn.Substring(0, ino)
                End If
                sIn = sIn.Replace(" ", "-")
                If sIn.Substring(4, 1) = "0" Then
                    sIn = sIn.Substring(0, 4) & sIn.Substring(5)
                End If
            Case "ZLB", "ZVN", "ZVS", "ZVV"
                Dim ino As Integer = sIn.LastIndexOf(".")
                If ino > 0 Then
                    sIn = sIn.Substring(0, ino)
                End If
                sIn = sIn.Replace(".", "_")
                sIn = sIn.Replace(" ", "_")
            ' Needs at least one dot; only the first two dot-separated pieces are kept.
            Case "ZLV"
                Dim s() As String = sIn.Split(New Char() {"."c})
                s(0) = s(0).Replace(" ", "_")
                sIn = s(0) & "_" & s(1)
            Case "HBN", "HBS", "HBV"
                Dim iNo As Integer = sIn.LastIndexOf("-")
                If (iNo > 0) Then
                    sIn = sIn.Substring(0, iNo)
                End If
                sIn = sIn.Replace(".", "-")
                sIn = sIn.Replace(" ", "_")
            Case "HDN", "HDS", "HDV"
                Dim iNo As Integer = sIn.LastIndexOf("-")
                If (iNo > 0) Then
                    sIn = sIn.Substring(0, iNo)
                End If
                sIn = sIn.Replace(".", "_")
                sIn = sIn.Replace(" ", "_")
            ' Strips a trailing hyphen suffix and then a trailing dot suffix before joining the
            ' rest with underscores.
            Case "MSL"
                Dim iNo As Integer = sIn.LastIndexOf("-")
                If (iNo > 0) Then
                    sIn = sIn.Substring(0, iNo)
                End If
                iNo = sIn.LastIndexOf(".")
                If (iNo > 0) Then
                    sIn = sIn.Substring(0, iNo)
                End If
                sIn = sIn.Replace(".", "_")
                sIn = sIn.Replace(" ", "_")
            ' Needs four pieces once hyphens are read as dots, and the fourth is left-padded to
            ' three digits: "MSN 10-2.5.7" gives "MSN_10-2-5-007" and finally
            ' "WZN_MSN_10_2_5_007".
            Case "MSN"
                sIn = sIn.Replace("-", ".")
                Dim s() As String = sIn.Split(New Char() {"."c})
                s(0) = s(0).Replace(" ", "_")
                While (s(3).Length < 3)  'Es muss immer drei Ziffern haben
                    s(3) = "0" & s(3)
                End While
                sIn = s(0) & "-" & s(1) & "-" & s(2) & "-" & s(3)
            ' Drops one leading zero from the second and third pieces and swaps their order: "LKF
            ' 1-02.03" gives "LKF1_3-2" and finally "WZN_LKF1_3_2".
            Case "LKF"
                sIn = sIn.Replace("-", ".")
                Dim s() As String = sIn.Split(New Char() {"."c})
                s(0) = s(0).Replace(" ", "")
                If (s(1).StartsWith("0")) Then
                    s(1) = s(1).Substring(1)
                End If
                If (s(2).StartsWith("0")) Then
                    s(2) = s(2).Substring(1)
                End If
                sIn = s(0) & "_" & s(2) & "-" & s(1)
            Case "FSN", "FSD"
                Dim s() As String = sIn.Split(New Char() {"."c})
                sIn = s(0) & "." & s(1) & "." & s(2)
            ' "ZTN 5-6.7.8" gives "ZTN_5_6-7.8" and finally "WZN_ZTN_5_6_7.8"; the last dot is
            ' kept.
            Case "ZTN"
                sIn = sIn.Replace("-", ".")
                Dim s() As String = sIn.Split(New Char() {"."c})
                s(0) = s(0).Replace(" ", "_")
                sIn = s(0) & "_" & s(1) & "-" & s(2) & "." & s(3)
            ' Produces an A part and a B part from the text before the first dot: "FSG 05.1" gives
            ' "WZN_FSG_A_5" and, in sParts, "WZN_FSG_B_5".
            Case "FSG"
                Dim s() As String = sIn.Split(New Char() {"."c})
                Dim t() As String = s(0).Split(New Char() {" "c})
                If (t(1).StartsWith("0")) Then
                    t(1) = t(1).Substring(1)
                End If
                sIn = t(0) & "_A-" & t(1)
                sParts = t(0) & "_B-" & t(1)
            Case "SBV"
                Dim s() As String = sIn.Split(New Char() {"."c})
                s(0) = s(0).Replace(" ", "_A-")
                sIn = s(0) & "-" & s(2)
            Case "SSB"
                Dim s() As String = sIn.Split(New Char() {"."c})
                Dim t() As String = s(0).Split(New Char() {" "c})
                sIn = t(0) & "_A-" & t(1) & "-" & s(1)
                sParts = t(0) & "_B-" & t(1) & "-" & s(1)
            ' The variant comes from the CAD data line for the same part, read with spaces
            ' removed. SUBTYP1, SUBTYP2 and SUBTYP3 select F1, F2k and F2l, tested in that order,
            ' and a missing subtype is logged and treated as F1.
            Case "SSG"
                Dim subtyp As String = sCatData.Replace(" ", "")
                Dim stype As String
                If (subtyp.Contains("SUBTYP1")) Then
                    stype = "F1"
                ElseIf (subtyp.Contains("SUBTYP2")) Then
                    stype = "F2k"
                ElseIf (subtyp.Contains("SUBTYP3")) Then
                    stype = "F2l"
                Else
                    gFrmLog.Output("CAT-DATA-LIST does not contain SUBTYPE for SSG", FrmLog.ErrorStates.ES_Error, "")
                    stype = "F1" 'Default
                End If
                Dim s() As String = sIn.Split(New Char() {"."c})
                Dim t() As String = s(0).Split(New Char() {" "c})
                s(0) = s(0).Replace(" ", "_A-")
                sIn = t(0) & "_A-" & t(1) & "_" & stype
                sParts = t(0) & "_B-" & t(1) & "_" & stype
            Case "FDT"
                Dim s() As String = sIn.Split(New Char() {"."c})
                s(0) = s(0).Replace(" ", "-")
                sIn = s(0) & "-" & s(1) & "_" & s(2)
            ' After the usual cut and hyphenation, a name with more than two hyphens also loses
            ' its last segment: "FHD 1.2.3-4" becomes "FHD-1-2-3", then "FHD-1-2", and finally
            ' "WZN_FHD_1_2".
            Case "FHD", "FHG", "FHS", "FSP", "FSS"
                Dim iNo As Integer = sIn.LastIndexOf("-")
                If (iNo > 0) Then
                    sIn = sIn.Substring(0, iNo)
                End If
                sIn = sIn.Replace(".", "-")
                sIn = sIn.Replace(" ", "-")
                If (CountCharacter(sIn, "-"c) > 2) Then
                    iNo = sIn.LastIndexOf("-")
                    If (iNo > 0) Then
                        sIn = sIn.Substring(0, iNo)
                    End If
                End If
            ' When the third piece is "0", up to two leading zeros are dropped from the second
            ' piece and "_0_" is inserted, so "ZZF 1.005.0" gives "WZN_ZZF_1_0_5". Otherwise the
            ' second piece is dropped, so "ZZF 1.5.2" gives "WZN_ZZF_1_2".
            Case "ZZF"
                sIn = sIn.Replace("-", ".")
                Dim s() As String = sIn.Split(New Char() {"."c})
                If (s(2) = "0") Then
                    If (s(1).StartsWith("0")) Then
                        s(1) = s(1).Substring(1)
                    End If
                    If (s(1).StartsWith("0")) Then
                        s(1) = s(1).Substring(1)
                    End If
                    sIn = s(0) & "_0_" & s(1)
                    sIn = sIn.Replace(" ", "_")
                Else
                    sIn = s(0) & "_" & s(2)
                    sIn = sIn.Replace(" ", "_")
                End If
            Case "HGN"
                Dim iNo As Integer = sIn.LastIndexOf("-")
                If (iNo > 0) Then
                    sIn = sIn.Substring(0, iNo)
                End If
                sIn = sIn.Replace(" ", "-").Replace(".", "_")
            ' The piece after the first underscore is left-padded to four digits: "VGR 12.5-9"
            ' gives "VGR-12_5", then "VGR-12_0005", and finally "WZN_VGR_12_0005". VBK below pads
            ' to three digits.
            Case "VGR", "VSR", "VPR", "VKK", "VKR"
                Dim iNo As Integer = sIn.LastIndexOf("-")
                If (iNo > 0) Then
                    sIn = sIn.Substring(0, iNo)
                End If
                sIn = sIn.Replace(" ", "-").Replace(".", "_")
                Dim s() As String = sIn.Split(New Char() {"_"c})
                While s(1).Length < 4
                    s(1) = "0" & s(1)
                End While
                sIn = String.Join("_", s)
            Case "VBK"
                Dim iNo As Integer = sIn.LastIndexOf("-")
                If (iNo > 0) Then
                    sIn = sIn.Substring(0, iNo)
                End If
                sIn = sIn.Replace(" ", "-").Replace(".", "_")
                Dim s() As String = sIn.Split(New Char() {"_"c})
                While s(1).Length < 3
                    s(1) = "0" & s(1)
                End While
                sIn = String.Join("_", s)
            Case "ZKB"
                sIn = sIn.Replace(" ", "_").Replace(".", "_").Replace("-", "_")
            ' Swaps the second and third underscore pieces and shortens a four-character third
            ' piece to its last three characters: "LKL 1.2345.6-9" gives "LKL1_6_345" and finally
            ' "WZN_LKL1_6_345".
            Case "LKL"
                Dim iNo As Integer = sIn.LastIndexOf("-")
                If (iNo > 0) Then
                    sIn = sIn.Substring(0, iNo)
                End If
                sIn = sIn.Replace(" ", "").Replace(".", "_")
                Dim s() As String = sIn.Split(New Char() {"_"c})
                Dim sTemp As String = s(1)
                s(1) = s(2)
                s(2) = sTemp
                If (s(2).Length = 4) Then
                    s(2) = s(2).Substring(1)
                End If
                sIn = String.Join("_", s)
            ' "LSL 2-1234.9" loses ".9" and becomes "LSL2.1234"; the four-character second piece
            ' loses its first character, giving "WZN_LSL2_234".
            Case "LSL", "LXL", "LSF", "LXF"
                Dim iNo As Integer = sIn.LastIndexOf(".")
                If (iNo > 0) Then
                    sIn = sIn.Substring(0, iNo)
                End If
                sIn = sIn.Replace(" ", "").Replace("-", ".")
                Dim s() As String = sIn.Split(New Char() {"."c})
                If (s(1).Length = 4) Then
                    s(1) = s(1).Substring(1)
                End If
                sIn = String.Join("_", s)
            ' Only names beginning "ZKN 1" are rebuilt from their first eight characters with "_2"
            ' appended. Other ZKN names go through only the common hyphen and prefix steps.
            Case "ZKN"
                If (sIn.StartsWith("ZKN 1")) Then
                    sIn = sIn.Substring(0, 8)
                    sIn = sIn.Replace(" ", "_").Replace(".", "_") & "_2"
                End If
            Case "LGA", "LGV"
                sIn = sIn.Substring(0, sIn.LastIndexOf("."))
                sIn = sIn.Replace(" ", "_").Replace(".", "_")
            ' Known types with no catalog part. sMsg receives the logged text, so the caller
            ' reports the part and counts an error.
            Case "DIN", "ZZK", "IPE", "Ble", "GEW"
                sMsg = gFrmLog.Output("part does not exist in S3D.", FrmLog.ErrorStates.ES_Error, "")
            Case Else
                sMsg = gFrmLog.Output("part not implemented.", FrmLog.ErrorStates.ES_Error, "")
        End Select
        ' HZ*, FSN and FSD names keep their hyphens; all others use underscores in both names.
        If Not (Header.StartsWith("HZ") Or Header.StartsWith("FSN") Or Header.StartsWith("FSD")) Then
            sParts = sParts.Replace("-", "_")
            sIn = sIn.Replace("-", "_")
        End If
        If sParts.Length > 0 Then
            sParts = "WZN_" & sParts
        End If
        If Not (Header.StartsWith("FSN") Or Header.StartsWith("FSD")) Then
            Return "WZN_" & sIn
        Else
            Return sIn
        End If

    End Function

    ''' <summary>
    ''' Number of times ch occurs in value; createPartName uses it to detect names with more than
    ''' two hyphens.
    ''' </summary>
    Public Function CountCharacter(value As String, ch As Char) As Integer
        Return value.Count(Function(c As Char) c = ch)
    End Function

    ''' <summary>
    ''' Places all components for this file into mSupport, returns how many were created, and adds
    ''' to iErr and iOK along the way. A support must be present, because its members are used
    ''' without a check; any exception ends the run with Status ComponentsPlaceInError. It resets
    ''' the node, optionally deletes earlier plugin components, writes header and LK data, resolves
    ''' each PART line, places one component per OBJECT, and adds leftover quantities at the end.
    ''' </summary>
    Public Function CreateParts(ByRef iErr As Integer, ByRef iOK As Integer, ByVal bRemoveOld As Boolean) As Integer
        Dim iCreated As Integer = 0
        Dim sPartName As String = ""
        Try
            Dim iErrOld As Integer = iErr
            ' Clearing the children also detaches the support node, so it is added back to stay
            ' first.
            mNode.Nodes.Clear()
            If Not SupportNode Is Nothing Then
                mNode.Nodes.Add(SupportNode)
            End If

            ' Mismatches are only logged at debug level and never stop placement.
            If oFinActionPart.PartList.Count <> oFinActionCount.CountParts Then
                gFrmLog.Output("Invalid number of parts: count = " & oFinActionCount.CountParts & ", but " & oFinActionPart.PartList.Count & " foun.", FrmLog.ErrorStates.ES_Debug, "")
            End If
            If oFinActionObject.ObjectList.Count <> oFinActionCount.CountObjects Then
                gFrmLog.Output("Invalid number of objects: count = " & oFinActionCount.CountObjects & ", but " & oFinActionObject.ObjectList.Count & " foun.", FrmLog.ErrorStates.ES_Debug, "")
            End If
            If oFinActionCadData.CadDataList.Count <> oFinActionCount.CountCadData Then
                gFrmLog.Output("Invalid number of parts: count = " & oFinActionCount.CountCadData & ", but " & oFinActionCadData.CadDataList.Count & " foun.", FrmLog.ErrorStates.ES_Debug, "")
            End If
            If bRemoveOld Then
                RemoveOldParts(mSupport)
            End If
            ' Records the source file name and the tool's name and version on the support itself.
            mSupport.SetPropertyValue(System.IO.Path.GetFileName(FullFileName), "IJHgr3rdParty", "ThirdPartySupName")
            mSupport.SetPropertyValue(My.Application.Info.ProductName & " " & My.Application.Info.Version.ToString(), "IJHgr3rdParty", "ProgVersion")
            If (mSupport.SupportsInterface("IJUAHgrDesignSupp")) Then
                ' Each LK line sets a support property named after its key; for example "DISTANCE
                ' 020" sets DISTANCE to "020", and LK_TYP is written as LK_Typ. Force and movement
                ' values are reordered by Check6ValueString first. A line with a key but no value
                ' is skipped.
                For Each sData As String In oFinActionLKData.LKDataList
                    'RH_TYP AAO; LK_TYP Federspeicher; LK_NUM Faltenbalg; DISTANCE 020; LOAD_TYPE 1/4; SPRINGRATE_G 392;596 ; FORCE_NORMAL 12,4 CP ; FORCE_ALL 12,4 CP ; Z_STATLOAD 12,4 CP  ; DYNFORCE 12,4 CP ; MOV_NORMAL 12,4 CP 0,5 2 20 -20 20 ; MOV_ALL 12,4 CP 0,5 2 20 -20 20 ; MOV_HANGER 12,4 CP ; Z_TEST_LOAD 12,4 CP ; VERTIKALDIR_UP 1
                    Dim i As Integer = sData.IndexOf(" ")
                    Dim sKey As String
                    If i < 0 Then
                        sKey = sData
                    Else
                        sKey = sData.Substring(0, i).Trim()
                        sData = sData.Substring(i + 1).Trim()

                        Select Case sKey
                            Case "LK_TYP"
                                mSupport.SetPropertyValue(sData, "IJUAHgrDesignSupp", "LK_Typ")
                            Case "FORCE_ALL", "FORCE_NORMAL", "MOV_NORMAL", "MOV_ALL"
                                mSupport.SetPropertyValue(Check6ValueString(sData), "IJUAHgrDesignSupp", sKey)
                            Case Else
                                mSupport.SetPropertyValue(sData, "IJUAHgrDesignSupp", sKey)
                        End Select
                    End If
                Next
            End If

            ' Catalog parts are fetched through the active connection of the working set, by the
            ' names that createPartName produces.
            Dim oCat As CatalogBaseHelper = New CatalogBaseHelper(Ingr.SP3D.Common.Client.Services.ClientServiceProvider.WorkingSet.ActiveConnection)
            Dim dicMyPartList As New Dictionary(Of String, MyPartInfo)
            Dim dicCadData As New Dictionary(Of String, String)
            ' Indexes CAD data by the reference number in its first semicolon field, so a PART
            ' line can find its subtype data. A repeated reference number makes Add throw and ends
            ' the run.
            For Each sData As String In oFinActionCadData.CadDataList
                Dim i As Integer = sData.IndexOf(" ")
                Dim sKey As String
                If i < 0 Then
                    sKey = sData
                Else
                    sKey = sData.Substring(0, i)
                    sData = sData.Substring(i + 1)
                    Dim s() As String = sData.Split(";"c)
                    Dim sRefNum = s(0).Trim
                    dicCadData.Add(sRefNum, sData)
                End If
            Next

            ' PART values have the form "orgnum; quantity; type". The orgnum keys dicMyPartList
            ' and matches the TeilInStrang of OBJECT records; a repeated orgnum makes Add throw.
            ' Parts that cannot be named or found still get an entry without a part, so their
            ' objects are skipped without a second error.
            For Each sData As String In oFinActionPart.PartList
                Dim i As Integer = sData.IndexOf(" ")
                Dim sKey As String
                If i < 0 Then
                    sKey = sData
                Else
                    sKey = sData.Substring(0, i)
                    sData = sData.Substring(i + 1)
                    Dim s() As String = sData.Split(";"c)
                    Dim sOrgNum = s(0).Trim
                    Dim sPartNum = s(1).Trim
                    Dim sTyp = s(2).Trim
                    sPartName = "Part(" & sOrgNum & ") " & sTyp & " "
                    gFrmLog.Reference(2) = sPartName
                    Dim sCad As String = ""
                    dicCadData.TryGetValue(sOrgNum, sCad)
                    Dim sSubType As String = ""
                    Dim sPartsMsg As String = ""
                    Dim sParts As String = ""
                    ' sSubType receives the three-letter header, which becomes mHeader and selects
                    ' the placement rules.
                    sTyp = createPartName(sTyp, sSubType, sPartsMsg, sParts, sCad)
                    ' A name that could not be built is reported under the part's label and the
                    ' file node turns red. The placeholder entry keeps the orgnum known to the
                    ' object loop.
                    If sPartsMsg.Length > 0 Then
                        Dim oNo1 As System.Windows.Forms.TreeNode = mNode.Nodes.Add(sPartName & " " & sPartsMsg)
                        mNode.ForeColor = Drawing.Color.Red
                        oNo1.ForeColor = Drawing.Color.Red
                        iErr += 1
                        dicMyPartList.Add(sOrgNum, New MyPartInfo("", "", Nothing, 0))
                        Continue For
                    End If
                    Dim oPart As Part = Nothing
                    Try
                        oPart = CType(oCat.GetPart(sTyp), Part)
                    Catch ex As Exception
                        oPart = Nothing
                    End Try
                    If oPart Is Nothing Then
                        Dim oNo1 As System.Windows.Forms.TreeNode = mNode.Nodes.Add(sPartName & " " & gFrmLog.Output(sTyp & " not found in catalog.", FrmLog.ErrorStates.ES_Error, ""))
                        mNode.ForeColor = Drawing.Color.Red
                        oNo1.ForeColor = Drawing.Color.Red
                        iErr += 1
                        dicMyPartList.Add(sOrgNum, New MyPartInfo("", "", Nothing, 0))
                    Else
                        Dim oInfo As New MyPartInfo(sTyp, sSubType, oPart, sPartNum)
                        dicMyPartList.Add(sOrgNum, oInfo)
                        ' A missing second part is reported as an error, but the first part is
                        ' still placed on its own.
                        If sParts.Length > 0 Then
                            Dim oPart2 As Part = Nothing
                            Try
                                oPart2 = CType(oCat.GetPart(sParts), Part)
                            Catch ex As Exception
                                oPart2 = Nothing
                            End Try
                            If oPart2 Is Nothing Then
                                Dim oNo1 As System.Windows.Forms.TreeNode = mNode.Nodes.Add(sPartName & " " & gFrmLog.Output(sParts & " not found in catalog.", FrmLog.ErrorStates.ES_Error, ""))
                                mNode.ForeColor = Drawing.Color.Red
                                oNo1.ForeColor = Drawing.Color.Red
                                iErr += 1
                            Else
                                oInfo.mPartName2 = sParts
                                oInfo.mPart2 = oPart2
                            End If
                        End If
                    End If
                End If
            Next

            gFrmLog.Reference(2) = ""
            ' dMax becomes half the largest Query, and every object's y is reduced by it. With
            ' Query values 0.2 and 0.6, dMax is 0.3 and the offsets become -0.1 and 0.3; because
            ' it starts at 0, negative Query values never raise it.
            Dim dMax As Double = 0
            For Each oCatObj As myCatObject In oFinActionObject.ObjectList
                Dim d As Double = oCatObj.Query
                If (d > dMax) Then
                    dMax = d
                End If
            Next
            dMax = 0.5 * dMax
            ' Each object uses up one unit of its part's quantity, even when the part is a
            ' placeholder and nothing is placed.
            For Each oCatObj As myCatObject In oFinActionObject.ObjectList
                Dim sPartNum As String = CStr(oCatObj.Teilnummer)
                Dim sOrgNum As String = CStr(oCatObj.TeilInStrang)
                Dim dRotZ As Double = 0
                Dim dRotX As Double = 0
                Dim sRotX As String = "Surface"
                Dim sPartName1 As String = ""
                Dim x As Double = 0
                Dim y As Double = 0
                Dim z As Double = 0
                Dim dEinbau As Double = 0
                Dim bSecondPart As Boolean = False

                dRotZ = oCatObj.Rotation
                x = oCatObj.Querx
                y = oCatObj.Query
                z = oCatObj.Height
                dEinbau = oCatObj.Einbaumass

                sPartName = sPartNum & "  " & sOrgNum & " "
                Dim oInfo As MyPartInfo = Nothing
                ' An object whose TeilInStrang matches no PART line is reported and counted as an
                ' error.
                If (Not dicMyPartList.TryGetValue(sOrgNum, oInfo)) Then
                    Dim oNo As System.Windows.Forms.TreeNode = mNode.Nodes.Add(sPartName & " " & gFrmLog.Output("Part No. " & sOrgNum & " not found.", FrmLog.ErrorStates.ES_Error, ""))
                    mNode.ForeColor = Drawing.Color.Red
                    oNo.ForeColor = Drawing.Color.Red
                    iErr += 1
                    Continue For
                End If
                ' Both catalog parts of a pair are placed from the same inputs; the second call
                ' passes True so PlaceComponent applies its second-part rules.
                With oInfo
                    .count -= 1
                    If Not oInfo.mPart Is Nothing Then
                        PlaceComponent(oInfo, oInfo.mPart, oInfo.mPartName, sPartName, x, y - dMax, z, dEinbau, dRotZ, iOK, iErr, iCreated, False, oCatObj, dicMyPartList)
                        If Not oInfo.mPart2 Is Nothing Then
                            PlaceComponent(oInfo, oInfo.mPart2, oInfo.mPartName2, sPartName, x, y - dMax, z, dEinbau, dRotZ, iOK, iErr, iCreated, True, oCatObj, dicMyPartList)
                        End If
                    End If
                End With
            Next

            gFrmLog.Reference(2) = ""
            ' Quantity left after all objects is added as extra components at the support
            ' position; for example 3 ordered with 2 objects leaves 1. These extras get none of
            ' the port moves and rotations that PlaceComponent applies. Placeholders without a
            ' part are skipped, and so is their remaining quantity.
            For Each sItem As KeyValuePair(Of String, MyPartInfo) In dicMyPartList
                Dim oInfo As MyPartInfo = sItem.Value
                If oInfo.count > 0 And Not oInfo.mPart Is Nothing Then
                    sPartName = "Additional Part " & " " & sItem.Key & " "
                    gFrmLog.Reference(2) = sPartName

                    Dim oPos As New Ingr.SP3D.Common.Middle.Position(mSupport.SupportPosition)
                    Dim oPosOut As Position = New Position(mSupport.SupportPosition)
                    For i As Integer = 1 To oInfo.count
                        Dim oSupportComp As SupportComponent = mSupport.AddSupportComponent(oInfo.mPart, oPosOut, oPos)
                        iCreated += 1
                        Add3dParty(oSupportComp)
                        Dim oNe1 As System.Windows.Forms.TreeNode = mNode.Nodes.Add(sPartName & "Part added: " & oInfo.mPartName)
                        oNe1.Tag = oSupportComp
                    Next
                End If
            Next

            gFrmLog.Reference(2) = ""
            ' Any error added during this run, including the ones PlaceComponent counts, marks the
            ' file as placed with errors.
            If (iErrOld < iErr) Then
                Status = FINStatus.ComponentsPlaceInError
            Else
                Status = FINStatus.ComponentsPlaced
            End If
        Catch ex As Exception
            Msg = gFrmLog.ExceptionHandler(ex, "")
            Status = FINStatus.ComponentsPlaceInError
        End Try
        Return iCreated
    End Function

    ''' <summary>
    ''' Adds one component and brings it into position. The insertion point starts at the support
    ''' position, is offset by x and y along the global or the support axes, and gets an absolute
    ''' height of z minus Einbaumass. Header rules then adjust heights, choose the port to align and
    ''' set rotations. The component is moved so that port lands on the insertion point, then
    ''' rotated about port origins around X, Y and Z in that order. The Finally block raises exactly
    ''' one of iOk or iErr per call, even on early exit.
    ''' </summary>
    Private Sub PlaceComponent(ByVal oInfo As MyPartInfo, ByVal oPart As Ingr.SP3D.ReferenceData.Middle.Part, ByVal sPartName As String, ByVal PartNameDebug As String,
                               ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal Einbaumass As Double, ByVal RotationZ As Double,
                               ByRef iOk As Integer, ByRef iErr As Integer, ByRef iCreated As Integer,
                               ByVal SecondPart As Boolean, ByVal sCatObj As myCatObject,
                               ByVal dicParts As Dictionary(Of String, FinFile.MyPartInfo))
        Dim einbaumassRohr As Double
        Dim bHasError As Boolean = False

        Try
            Dim RotationX As Double = 0
            Dim RotationY As Double = 0
            Dim RemoveString As String = "Surface"
            Dim RemoveStringForRotX As String = ""
            Dim RemoveStringForRotY As String = ""
            Dim AddToNode As Boolean = False    'True: Die Baugruppe soll an dem zweiten Rohrende positioniert werden: Das Rohr geht vom Stützpunk nach oben

            PartNameDebug = PartNameDebug & " " & sPartName
            gFrmLog.Reference(2) = PartNameDebug
            ' Place2SecondPort is the inverse of the OriginalPosition setting; ZLN, ZVN, ZVV, ZVS,
            ' ZLV, ZOM, ZLK and ZZF use it to choose other ports and rotations.
            Dim Place2SecondPort As Boolean = Not gParameters.OriginalPosition
            Dim OriginalPos As Position = New Position(mSupport.SupportPosition)
            Dim InsertPoint As Position = New Position(mSupport.SupportPosition)
            System.Diagnostics.Debug.Print(PartNameDebug)
            Dim xs As Vector = mSupport.XAxis
            Dim ys As Vector = mSupport.YAxis
            Dim zs As Vector = mSupport.ZAxis
            Dim vBasis As New Vector(1, 0, 0)
            ' Angle between global X and the support's Y axis, computed with global Z as the
            ' reference. For the listed header families it is added to the Z rotation, so those
            ' parts follow the support's orientation, unless it is within twice EPSILON of zero.
            Dim dAngle As Double = vBasis.Angle(ys, New Vector(0, 0, 1))
            If ((dAngle > 2 * gParameters.EPSILON) And (oInfo.mHeader.StartsWith("HZ") Or
                                            oInfo.mHeader.StartsWith("HD") Or
                                            oInfo.mHeader.StartsWith("HB") Or
                                            oInfo.mHeader.StartsWith("HG") Or
                                            oInfo.mHeader.StartsWith("MS") Or
                                            oInfo.mHeader.StartsWith("L") Or
                                            oInfo.mHeader.StartsWith("FL") Or
                                            oInfo.mHeader.StartsWith("FSN") Or
                                            oInfo.mHeader.StartsWith("FSD"))) Then
                RotationZ += dAngle
            End If
            ' If the support's Y axis has almost no global Y component, x and y are added to
            ' global X and Y. Otherwise y is measured along the support's X axis and x along its Y
            ' axis, by setting the axis vectors' lengths before offsetting. In both cases Z is set
            ' absolutely, not relative to the support.
            If (Math.Abs(ys.Y) < gParameters.EPSILON) Then
                InsertPoint.X += x
                InsertPoint.Y += y
                InsertPoint.Z = z - Einbaumass
            Else
                xs.Length = y
                ys.Length = x
                InsertPoint = InsertPoint.Offset(xs).Offset(ys)
                InsertPoint.Z = z - Einbaumass
            End If
            ' OriginalPos is the insertion point raised by Einbaumass, which puts it back at
            ' height z; several rules below shift both points by Einbaumass or swap them.
            OriginalPos = New Position(InsertPoint)
            OriginalPos.Z = OriginalPos.Z + Einbaumass
            Dim bAddTwoParty As Boolean = False
            Dim supObjects(1) As MemberPart

            ' Collects at most two supporting objects, and afterwards i holds how many were found
            ' (0, 1 or 2). The vertical and horizontal rules test i = 0 to flip parts when the
            ' support has no supporting objects. An object that is not a MemberPart makes CType
            ' throw, which counts as an error.
            Dim i As Integer = 0
            For Each o As BusinessObject In mSupport.SupportingObjects
                supObjects(i) = CType(o, MemberPart)
                i += 1
                If i > 1 Then
                    Exit For
                End If
            Next
            ' RemoveString names the port moved onto InsertPoint and used as the pivot for the Z
            ' rotation; RemoveStringForRotX and RemoveStringForRotY are the pivots for X and Y
            ' rotations. Headers not listed keep the "Surface" port and no extra rotation.
            Select Case oInfo.mHeader
                Case "FHD"
                    OriginalPos.Z += Einbaumass
                    InsertPoint.Z += Einbaumass
                    RemoveString = "Hole"
                    RotationZ += Math.PI / 2
                Case "FHG"
                    OriginalPos.Z += Einbaumass
                    InsertPoint.Z += Einbaumass
                    RemoveString = "RodEnd2"
                Case "FHS"
                    RemoveString = "Structure"
                    OriginalPos.Z += Einbaumass
                    InsertPoint.Z += Einbaumass
                ' As for SSB and SSG below, the first part of a pair gets a length of Einbaumass
                ' minus half its Diameter1, so Einbaumass 0.5 and diameter 0.1 give 0.45. The
                ' second part is only raised by Einbaumass.
                Case "FSG"
                    RemoveString = "Port1"
                    If SecondPart Then
                        InsertPoint.Z += Einbaumass
                    Else
                        Dim dDia As Double = CDbl(CType(oPart.GetPropertyValue("IJUAhsDiameter1", "Diameter1"), PropertyValueDouble).PropValue)
                        AddToNode = True    'Hier kommt eine neue Node
                        einbaumassRohr = Einbaumass - 0.5 * dDia
                    End If
                ' Turned half a turn about Y around the Structure port, which is also the port
                ' aligned with the insertion point.
                Case "FSS", "FSP"
                    RemoveString = "Structure"
                    RemoveStringForRotY = "Structure"
                    RotationY += Math.PI
                Case "HBN", "HBV", "HBS", "HDN", "HDV", "HDS", "HZN", "HZV", "HZS"
                    RemoveString = "Route"
                Case "KHD", "KVD"
                    RemoveString = "RodEnd"
                Case "MBS", "MBW"
                    RemoveString = "Structure"
                    RotationZ = RotationZ + Math.PI / 2
                Case "MSL"
                    RemoveString = "Route"
                Case "SBV"
                    RemoveString = "Port1"
                    einbaumassRohr = Einbaumass
                    AddToNode = True    'Hier kommt eine neue Node
                Case "SSB"
                    RemoveString = "Port1"
                    If SecondPart Then
                        InsertPoint.Z += Einbaumass
                    Else
                        Dim dDia As Double = CDbl(CType(oPart.GetPropertyValue("IJUAhsDiameter1", "Diameter1"), PropertyValueDouble).PropValue)
                        AddToNode = True    'Hier kommt eine neue Node
                        einbaumassRohr = Einbaumass - 0.5 * dDia
                    End If
                Case "SSG"
                    RemoveString = "Port1"
                    If SecondPart Then
                        InsertPoint.Z += Einbaumass
                    Else
                        Dim dDia As Double = CDbl(CType(oPart.GetPropertyValue("IJUAhsDiameter1", "Diameter1"), PropertyValueDouble).PropValue)
                        AddToNode = True    'Hier kommt eine neue Node
                        einbaumassRohr = Einbaumass - 0.5 * dDia
                    End If
                Case "MSN"
                    RemoveString = "Route"
                    RotationZ = RotationZ + Math.PI / 2
                Case "ZBK"
                    RemoveString = "Port1"
                ' Orientation depends on the neighbours. After a ZLN part the Z rotation gains a
                ' quarter turn. Before a ZRM or ZLM part the component is flipped about X around
                ' RodEnd; otherwise both points are raised by Einbaumass.
                Case "ZGM"
                    RemoveString = "RodEnd"
                    Dim teil As String = sCatObj.PreviousTyp(dicParts)
                    If (teil = "ZLN") Then
                        RotationZ += Math.PI / 2
                    End If
                    teil = sCatObj.NextTyp(dicParts)
                    If (teil = "ZRM" OrElse teil = "ZLM") Then
                        RemoveStringForRotX = "RodEnd"
                        RotationX += Math.PI
                    Else
                        OriginalPos.Z += Einbaumass
                        InsertPoint.Z += Einbaumass
                    End If
                Case "ZGW"
                    RemoveString = "Structure"
                    Dim teil As String = sCatObj.PreviousTyp(dicParts)
                    If (teil = "ZOM") Then

                    Else
                        OriginalPos.Z += Einbaumass
                        InsertPoint.Z += Einbaumass
                    End If
                Case "ZLB"
                    RemoveString = "Route"
                Case "ZLN"
                    ' With Place2SecondPort set, the part turns a quarter turn about X around
                    ' Hole1 and a further quarter turn about Z. After a ZGM part it gains another
                    ' half turn about X.
                    If Place2SecondPort Then
                        RotationX = Math.PI / 2
                        RemoveStringForRotX = "Hole1"
                        RotationZ = RotationZ + Math.PI / 2    'Die Rotation um 90° um Z-Achse
                    End If
                    RemoveString = "Hole1"
                    Dim sTeil As String = sCatObj.PreviousTyp(dicParts)
                    If (sTeil = "ZGM") Then
                        RotationX += Math.PI
                    End If
                Case "ZVN", "ZVV", "ZVS"
                    If Place2SecondPort Then
                        RemoveStringForRotX = "Hole1"
                        RotationX = Math.PI / 2
                    End If
                    RemoveString = "Hole1"
                Case "ZLV"
                    RemoveString = "Route"
                    If Place2SecondPort Then
                        RemoveStringForRotX = "Route"
                    End If
                ' With Place2SecondPort set, the insertion and original points are swapped, so the
                ' RodEnd port goes to the upper point. After a ZGW part the component is also
                ' flipped about X and both points are lowered by Einbaumass.
                Case "ZOM"
                    If Place2SecondPort Then
                        Dim poti As Position = InsertPoint
                        InsertPoint = OriginalPos
                        OriginalPos = poti
                        RemoveString = "RodEnd"
                        RemoveStringForRotX = "RodEnd"
                        Dim sTeil As String = sCatObj.PreviousTyp(dicParts)
                        If (sTeil = "ZGW") Then
                            RotationX += Math.PI
                            OriginalPos.Z -= Einbaumass
                            InsertPoint.Z -= Einbaumass
                        End If
                    End If
                Case "ZHM", "ZSM"
                    RemoveString = "RodEnd1"
                Case "ZLK"
                    RemoveString = "Hole1"
                    ' With Place2SecondPort set, the part turns a quarter turn about X and a half
                    ' turn about Z, both around Hole1.
                    If Place2SecondPort Then
                        RemoveStringForRotY = "Hole1"
                        RotationX = Math.PI / 2
                        RemoveStringForRotX = "Hole1"
                        RemoveString = "Hole1"
                        RotationZ = RotationZ + Math.PI

                    End If
                Case "ZLM"
                    RemoveString = "RodEnd1"
                Case "ZRM"
                    RemoveString = "RodEnd1"
                    AddToNode = True    'Hier kommt eine neue Node
                    einbaumassRohr = Einbaumass
                Case "ZPK"
                    RemoveString = "Port1"
                    OriginalPos.Z += Einbaumass
                    InsertPoint.Z += Einbaumass
                    Dim teil As String = sCatObj.PreviousTyp(dicParts)
                    If (teil = "ZRM" OrElse teil = "ZLM") Then
                        RotationX += Math.PI
                    End If
                Case "ZRN"
                    RemoveString = "RodEnd1"
                Case "ZTN"
                    RemoveString = "Route"
                    ' Raises both points by Einbaumass plus 10.5 times METERPERMM.
                    Dim dDia As Double = 10.5
                    OriginalPos.Z = OriginalPos.Z + Einbaumass + METERPERMM * dDia
                    InsertPoint.Z = InsertPoint.Z + Einbaumass + METERPERMM * dDia
                Case "ZZF"
                    ' Checks the character at index 11 of the full catalog name. When it is "0"
                    ' and Place2SecondPort is set, the original point moves back by half the
                    ' part's Length1 in X and half its Width1 in Y.
                    If (oInfo.mPartName.Substring(11, 1) = "0") Then
                        RemoveString = "Port1"
                        If Place2SecondPort Then
                            Dim dL As Double = CDbl(CType(oInfo.mPart.GetPropertyValue("IJUAhsLength1", "Length1"), PropertyValueDouble).PropValue)
                            Dim dW As Double = CDbl(CType(oInfo.mPart.GetPropertyValue("IJUAhsWidth1", "Width1"), PropertyValueDouble).PropValue)
                            OriginalPos.X -= 0.5 * dL
                            OriginalPos.Y -= 0.5 * dW
                        End If
                    End If
                    AddToNode = True    'Hier kommt eine neue Node
                    einbaumassRohr = Einbaumass
                Case "HGN", "HGV", "VGR"
                    RemoveString = "Route"
                ' Turned a quarter turn about X and a quarter turn back about Y, both around
                ' Route; VKK parts get one more move after the rotations.
                Case "VKK", "VKR"
                    RemoveString = "Route"
                    RotationX = Math.PI / 2
                    RemoveStringForRotX = "Route"
                    RemoveStringForRotY = "Route"
                    RotationY = -Math.PI / 2

                Case "VBK"
                    RemoveString = "Route"
                    ' Both points are lowered by half the part's Width1 and raised by Einbaumass.
                    Dim H As Double = CDbl(CType(oPart.GetPropertyValue("IJUAhsWidth1", "Width1"), PropertyValueDouble).PropValue)
                    OriginalPos.Z -= H * 0.5
                    OriginalPos.Z += Einbaumass
                    InsertPoint.Z -= H * 0.5
                    InsertPoint.Z += Einbaumass
                Case "ZKB", "ZKN"
                    RemoveString = "Structure"
                    OriginalPos.Z += Einbaumass
                    InsertPoint.Z += Einbaumass
                Case "KHS"
                    RemoveString = "RodEnd"
                Case "LSL", "LKL", "LXL", "FSN", "FSD"      'Vertikal
                    RemoveString = "Route"
                    OriginalPos.Z += Einbaumass
                    InsertPoint.Z += Einbaumass
                    ' Flips the part about Y when the support has no supporting objects or when a
                    ' ZTN part comes before it.
                    If (i = 0 Or sCatObj.PreviousTyp(dicParts) = "ZTN") Then
                        RemoveStringForRotY = "Route"
                        RotationY = RotationY + Math.PI
                    End If
                Case "LSF", "LKF", "LXF"                    'Horizontal
                    RemoveString = "Route"
                    OriginalPos.Z += Einbaumass
                    InsertPoint.Z += Einbaumass
                    If (i = 0) Then
                        RemoveStringForRotY = "Route"
                        RotationY = RotationY + Math.PI
                    End If
                Case Else
                    System.Diagnostics.Debug.Print("No info for " & oInfo.mHeader)
            End Select

            System.Diagnostics.Debug.Print("Previous Part: " & sCatObj.PreviousTyp(dicParts))
            System.Diagnostics.Debug.Print("Next Part: " & sCatObj.NextTyp(dicParts))

            Dim oSupportComp As SupportComponent
            Dim oNe As System.Windows.Forms.TreeNode
            If bAddTwoParty Then
                oSupportComp = mSupport.AddSupportComponent(oPart, InsertPoint, OriginalPos)
                oNe = mNode.Nodes.Add(PartNameDebug & gFrmLog.Output("Part added: " & sPartName & " at " & PosToString(InsertPoint) & " -  " & PosToString(OriginalPos), FrmLog.ErrorStates.ES_Informational, ""))
            Else
                oSupportComp = mSupport.AddSupportComponent(oPart, InsertPoint)
                oNe = mNode.Nodes.Add(PartNameDebug & gFrmLog.Output("Part added: " & sPartName & " at " & PosToString(InsertPoint), FrmLog.ErrorStates.ES_Informational, ""))
            End If

            iCreated += 1
            Add3dParty(oSupportComp)
            oNe.Tag = oSupportComp

            ' Lengths based on Einbaumass are written only where the component supports the
            ' interface; einbaumassRohr is 0 unless a header rule above set it.
            If (oSupportComp.SupportsInterface("IJOAHgrOccLength")) Then
                oSupportComp.SetPropertyValue(einbaumassRohr, "IJOAHgrOccLength", "Length")
            End If
            If (oSupportComp.SupportsInterface("IJUAhsInstalledRodTakeOut")) Then
                oSupportComp.SetPropertyValue(Einbaumass, "IJUAhsInstalledRodTakeOut", "InstalledRodTakeOut")
            End If
            If (oSupportComp.SupportsInterface("IJUAhsInstalledRodAddIn")) Then
                oSupportComp.SetPropertyValue(Einbaumass, "IJUAhsInstalledRodAddIn", "InstalledRodAddIn")
            End If

            ' Spring-type components receive the spring data lines. If a HOT value reads as 12.4,
            ' the operating load is written as 12400. A negative TRAVEL sets movement direction 2,
            ' otherwise 1. A DEVIATION of 30 exceeds 25 and is written as 0.3, and with Einbaumass
            ' 0.5 a BLOCKPOS of 120 gives a column height of 0.62. FH_TYP goes onto the support,
            ' so each spring component writes it again.
            If (oInfo.mHeader.StartsWith("FH") Or oInfo.mHeader.StartsWith("FSS") Or oInfo.mHeader.StartsWith("FSP")) Then
                Dim sRichtung As String = ""
                For Each sData As String In oFinActionAddData.AddDataList
                    Dim iNo As Integer = sData.IndexOf(" ")
                    Dim sKey As String
                    If iNo < 0 Then
                        sKey = sData
                    Else
                        sKey = sData.Substring(0, iNo).Trim()
                        sData = sData.Substring(iNo + 1).Trim()

                        Select Case sKey
                            Case "FH_TYP"
                                If (mSupport.SupportsInterface("IJUAHgrDesignSupp")) Then
                                    mSupport.SetPropertyValue(sData, "IJUAHgrDesignSupp", "FH_TYP")
                                End If
                            Case "HOT"
                                If (oSupportComp.SupportsInterface("IJUAhsOperatingLoad")) Then
                                    oSupportComp.SetPropertyValue("" & FrmParameter.ScParameter.parCGetDouble(sData.Replace(",", ".")) * 1000 & "", "IJUAhsOperatingLoad", "OperatingLoad")
                                End If
                            Case "TRAVEL"
                                If (oSupportComp.SupportsInterface("IJUAhsMovement")) Then
                                    oSupportComp.SetPropertyValue(sData.Replace(".", ","), "IJUAhsMovement", "Movement")
                                End If
                                If (oSupportComp.SupportsInterface("IJUAhsMovementDir")) Then
                                    If (FrmParameter.ScParameter.parCGetDouble(sData.Replace(",", ".")) < 0) Then
                                        sRichtung = "Down"
                                        oSupportComp.SetPropertyValue(2, "IJUAhsMovementDir", "MovementDirection")
                                    Else
                                        sRichtung = "Up"
                                        oSupportComp.SetPropertyValue(1, "IJUAhsMovementDir", "MovementDirection")
                                    End If
                                End If
                            Case "DEVIATION"
                                If (FrmParameter.ScParameter.parCGetDouble(sData.Replace(",", ".")) > 25) Then
                                    If (oSupportComp.SupportsInterface("IJUAhsMaxVariability")) Then
                                        oSupportComp.SetPropertyValue("" & FrmParameter.ScParameter.parCGetDouble(sData.Replace(",", ".")) / 100 & "", "IJUAhsMaxVariability", "MaxVariability")
                                    End If
                                End If
                            Case "BLOCKPOS"
                                If (oSupportComp.SupportsInterface("IJUAhsColumnHeight") And (oInfo.mHeader.StartsWith("FSS") Or oInfo.mHeader.StartsWith("FSP"))) Then
                                    oSupportComp.SetPropertyValue(Einbaumass + FrmParameter.ScParameter.parCGetDouble(sData.Replace(",", ".")) / 1000, "IJUAhsColumnHeight", "ColumnHeight")
                                End If

                            Case "EXCESSTRAVUP"

                            Case "EXCESSTRAVDN"

                        End Select
                    End If
                Next
            End If
            Dim oRemovePosition As Position = Nothing
            ' For KHS the target takes the RodEnd port's X and Y and the Structure port's height
            ' minus Einbaumass, so after the move the Structure port sits Einbaumass above
            ' InsertPoint.
            Select Case oInfo.mHeader
                Case "KHS"
                    Dim op1 As Position = getOriginOfPart(oSupportComp, "Structure")
                    oRemovePosition = getOriginOfPart(oSupportComp, "RodEnd")
                    Dim dH As Double = op1.Z - oRemovePosition.Z
                    oRemovePosition.Z = oRemovePosition.Z + dH - Einbaumass
            End Select
            If oRemovePosition Is Nothing Then
                ' When the port is missing, the component stays added but is neither moved nor
                ' rotated; the Finally block still counts the error.
                oRemovePosition = getOriginOfPart(oSupportComp, RemoveString)
                If oRemovePosition Is Nothing Then
                    gFrmLog.Output("Port '" & RemoveString & "' not found.", FrmLog.ErrorStates.ES_Error, "")
                    bHasError = True
                    Exit Sub
                End If
            End If
            ' The move is skipped when the port is already within 0.0001 of the insertion point;
            ' afterwards oRemovePosition holds the target.
            If (InsertPoint.DistanceToPoint(oRemovePosition) > 0.0001) Then
                Dim mat2 As New Matrix4X4
                mat2.Translate(InsertPoint.Subtract(oRemovePosition))
                oSupportComp.Transform(mat2)
                oRemovePosition = New Position(InsertPoint.X, InsertPoint.Y, InsertPoint.Z)
            End If

            ' Each rotation moves the pivot port to the origin, rotates about the global axis and
            ' moves back, so the pivot stays fixed. Pivots are read again after earlier
            ' transforms, and a missing pivot skips that rotation and flags an error.
            If Math.Abs(RotationX) > gParameters.EPSILON Then
                Dim opStruct As Position = getOriginOfPart(oSupportComp, RemoveStringForRotX)
                If Not opStruct Is Nothing Then
                    Dim mat4 As New Matrix4X4
                    mat4.Translate(New Vector(-opStruct.X, -opStruct.Y, -opStruct.Z))
                    oSupportComp.Transform(mat4)
                    mat4 = New Matrix4X4
                    mat4.Rotate(RotationX, New Vector(1, 0, 0))
                    oSupportComp.Transform(mat4)
                    mat4 = New Matrix4X4
                    mat4.Translate(New Vector(opStruct.X, opStruct.Y, opStruct.Z))
                    oSupportComp.Transform(mat4)
                Else
                    bHasError = True
                End If
            End If

            If Math.Abs(RotationY) > gParameters.EPSILON Then
                Dim opStruct As Position = getOriginOfPart(oSupportComp, RemoveStringForRotY)
                If Not opStruct Is Nothing Then
                    Dim mat4 As New Matrix4X4
                    mat4.Translate(New Vector(-opStruct.X, -opStruct.Y, -opStruct.Z))
                    oSupportComp.Transform(mat4)
                    mat4 = New Matrix4X4
                    mat4.Rotate(RotationY, New Vector(0, 1, 0))
                    oSupportComp.Transform(mat4)
                    mat4 = New Matrix4X4
                    mat4.Translate(New Vector(opStruct.X, opStruct.Y, opStruct.Z))
                    oSupportComp.Transform(mat4)
                Else
                    bHasError = True
                End If
            End If


            If Math.Abs(RotationZ) > gParameters.EPSILON Then
                Dim opStruct As Position = getOriginOfPart(oSupportComp, RemoveString)
                If Not opStruct Is Nothing Then
                    Dim mat4 As New Matrix4X4
                    mat4.Translate(New Vector(-opStruct.X, -opStruct.Y, -opStruct.Z))
                    oSupportComp.Transform(mat4)
                    mat4 = New Matrix4X4
                    mat4.Rotate(RotationZ, New Vector(0, 0, 1))
                    oSupportComp.Transform(mat4)
                    mat4 = New Matrix4X4
                    mat4.Translate(New Vector(opStruct.X, opStruct.Y, opStruct.Z))
                    oSupportComp.Transform(mat4)
                Else
                    bHasError = True
                End If
            End If

            ' VKK parts get a final move after the rotations: a point with the Route port's X and
            ' Y and a height of Hole1's height minus Einbaumass is moved onto InsertPoint. If
            ' either port is missing this throws and counts as an error.
            Select Case oInfo.mHeader
                Case "VKK"
                    Dim opRoute As Position = getOriginOfPart(oSupportComp, "Hole1")
                    oRemovePosition = getOriginOfPart(oSupportComp, "Route")
                    oRemovePosition.Z = opRoute.Z - Einbaumass
                    Dim mat2 As New Matrix4X4
                    mat2.Translate(InsertPoint.Subtract(oRemovePosition))
                    oSupportComp.Transform(mat2)
            End Select
        Catch ex As Exception
            gFrmLog.ExceptionHandler(ex, "")
            bHasError = True
        Finally
            If (bHasError) Then
                iErr += 1
            Else
                iOk += 1
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Marks a component as controlled by this tool and stores the product name, which
    ''' RemoveOldParts later checks, together with a four-part version number.
    ''' </summary>
    Private Sub Add3dParty(ByVal oSupportComponent As BusinessObject)
        Try
            oSupportComponent.SetPropertyValue(True, "IJHgr3rdParty", "ControlledBy3rdParty")
            oSupportComponent.SetPropertyValue(My.Application.Info.ProductName, "IJHgr3rdParty", "PluginAssyInfo")
            oSupportComponent.SetPropertyValue(My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build & "." & My.Application.Info.Version.MinorRevision, "IJHgr3rdParty", "ProgVersion")
        Catch ex As Exception
            gFrmLog.ExceptionHandler(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' For a six-token value such as "1 2 3 4 0 5", compares each of the first three tokens with
    ''' the token three places later and swaps them when the first is smaller, giving "4 2 5 1 0 3".
    ''' Tokens are split at single spaces, so a value that does not have exactly six tokens,
    ''' including one with doubled spaces, is returned unchanged and untrimmed.
    ''' </summary>
    Private Function Check6ValueString(ByVal ValueString As String) As String
        Dim sTrimmed As String = ValueString.Trim()
        Dim sArr() As String = sTrimmed.Split(" "c)
        If sArr.Length <> 6 Then
            Return ValueString
        End If
        Dim sc As String = ""
        For i As Integer = 0 To 2
            If (FrmParameter.ScParameter.parCGetDouble(sArr(i).Replace(",", ".")) < FrmParameter.ScParameter.parCGetDouble(sArr(i + 3).Replace(",", "."))) Then
                sc = sArr(i + 3)
                sArr(i + 3) = sArr(i)
                sArr(i) = sc
            End If
        Next
        ValueString = sArr(0) & " " & sArr(1) & " " & sArr(2) & " " & sArr(3) & " " & sArr(4) & " " & sArr(5)
        Return ValueString
    End Function

    ''' <summary>
    ''' Returns the origin of the first physical support port whose IJHgrPort Name equals sPortName,
    ''' or Nothing with a warning when none matches. Ports of other types are skipped, and an
    ''' exception is logged and also gives Nothing.
    ''' </summary>
    Private Function getOriginOfPart(ByVal oSupportComponent As SupportComponent, ByVal sPortName As String) As Position
        Try
            Dim oPos As Position = Nothing
            Dim oPorts As ReadOnlyCollection(Of Ingr.SP3D.Common.Middle.IPort) = oSupportComponent.GetConnectablePorts(PortType.PhysicalPort)
            For Each oPort As Ingr.SP3D.Common.Middle.IPort In oPorts
                Dim oBO As BusinessObject = CType(oPort, BusinessObject)
                If TypeOf oPort Is Ingr.SP3D.Support.Middle.Port Then
                    Dim po As Ingr.SP3D.Support.Middle.Port = CType(oPort, Ingr.SP3D.Support.Middle.Port)
                    Dim s As String = ""
                    If oBO.SupportsInterface("IJHgrPort") Then
                        s = CType(oBO.GetPropertyValue("IJHgrPort", "Name"), PropertyValueString).PropValue
                    End If
                    If (s = sPortName) Then
                        oPos = po.Origin
                        Exit For
                    End If
                End If
            Next
            If oPos Is Nothing Then
                gFrmLog.Output("Cannot find port " & sPortName & " on Part", FrmLog.ErrorStates.ES_Warning, "")
            End If
            Return oPos
        Catch ex As Exception
            gFrmLog.ExceptionHandler(ex, "")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Deletes the components below the support only when every one is flagged as controlled by a
    ''' third party and carries this tool's product name. The first child that fails either test
    ''' makes the method return before anything is deleted. Children are collected first and deleted
    ''' afterwards, so the relation is not changed while it is being enumerated. A child without
    ''' those properties makes the lookup or cast throw, which is logged and likewise deletes
    ''' nothing.
    ''' </summary>
    Private Sub RemoveOldParts(ByVal oSupport As BusinessObject)
        Try
            Dim oRel As RelationCollection = oSupport.GetRelationship("AssemblyHierarchy", "IsChildOf")
            Dim cRemove As Collection = New Collection
            For Each o As BusinessObject In oRel.TargetObjects
                Dim propInfo As PropertyValueString = CType(o.GetPropertyValue("IJHgr3rdParty", "PluginAssyInfo"), PropertyValueString)
                Dim propBool As PropertyValueBoolean = CType(o.GetPropertyValue("IJHgr3rdParty", "ControlledBy3rdParty"), PropertyValueBoolean)
                If (Not propBool.PropValue) Then
                    Return
                End If
                If (propInfo.PropValue <> My.Application.Info.ProductName) Then
                    Return
                End If
                cRemove.Add(o)
            Next
            For Each oRemove As BusinessObject In cRemove
                oRemove.Delete()
            Next
        Catch ex As Exception
            gFrmLog.ExceptionHandler(ex, "")
        End Try
    End Sub

End Class
