' Stand-in for the SP3D API (Ingr.SP3D.Common.Middle.Services): the host CAD system cannot be had
' here. ModelFile reads the plain XML model file into memory; the site, plant, connections and
' transactions work on that model.
Imports System.Collections.ObjectModel
Imports System.Xml.Linq
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Support.Middle
Imports Ingr.SP3D.Route.Middle
Imports Ingr.SP3D.Structure.Middle
Imports Ingr.SP3D.ReferenceData.Middle

Namespace Ingr.SP3D.Common.Middle.Services

  Public Enum SP3DPropType
    StringProperty = 1
    DoubleProperty = 2
    BooleanProperty = 3
    IntegerProperty = 4
  End Enum

  ''' <summary>The in-memory model: loaded from the model file, changed by the program.</summary>
  Public NotInheritable Class ModelFile
    Public Shared PlantName As String = ""
    Public Shared RootSystem As ModelSystem
    Public Shared ReadOnly Objects As New List(Of BusinessObject)
    Friend Shared ReadOnly Parts As New Dictionary(Of String, Part)(StringComparer.OrdinalIgnoreCase)
    Friend Shared ReadOnly Codelists As New Dictionary(Of String, CodelistInformation)(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly Schema As New Dictionary(Of String, SP3DPropType)(StringComparer.OrdinalIgnoreCase)
    Friend Shared ReadOnly Made As New List(Of BusinessObject)
    Friend Shared ReadOnly Removed As New List(Of BusinessObject)
    ''' <summary>Raised whenever objects are made, deleted or brought back.</summary>
    Public Shared Event Changed()

    Public Shared Sub Load(sPath As String)
      Objects.Clear() : Parts.Clear() : Codelists.Clear() : Schema.Clear() : Made.Clear() : Removed.Clear()
      Dim oDoc As XDocument = XDocument.Load(sPath)
      Dim oRoot As XElement = oDoc.Root
      PlantName = Attr(oRoot, "plant")
      For Each oIf In oRoot.Elements("schema").Elements("interface")
        For Each oProp In oIf.Elements("property")
          Schema(Attr(oIf, "name") & "." & Attr(oProp, "name")) = ParseType(Attr(oProp, "type"))
        Next
      Next
      For Each oCl In oRoot.Elements("codelist")
        Codelists(Attr(oCl, "name")) = New CodelistInformation(oCl.Elements("item").Select(
          Function(i) New CodelistItem(Attr(i, "name"), Attr(i, "display"), CInt(Attr(i, "value")))).ToList())
      Next
      For Each oPart In oRoot.Elements("catalog").Elements("part")
        Dim p As New Part With {.Name = Attr(oPart, "name"), .BOMDescription = Attr(oPart, "bom"),
                                .Low = ParsePos(Attr(oPart, "low")), .High = ParsePos(Attr(oPart, "high"))}
        SetID(p, oPart)
        ReadInterfaces(p, oPart)
        For Each oPort In oPart.Elements("port")
          p.PortOffsets.Add(Tuple.Create(Attr(oPort, "name"), ParsePos(Attr(oPort, "offset"))))
        Next
        Parts(p.Name) = p
      Next
      Dim dicByName As New Dictionary(Of String, BusinessObject)
      Dim lLinks As New List(Of Action)
      RootSystem = ReadSystem(oRoot.Element("system"), Nothing, dicByName, lLinks)
      For Each a In lLinks
        a()
      Next
      Made.Clear()
      RaiseEvent Changed()
    End Sub

    Private Shared Function ReadSystem(oEl As XElement, oParent As ModelSystem, dicByName As Dictionary(Of String, BusinessObject), lLinks As List(Of Action)) As ModelSystem
      Dim oSys As New ModelSystem With {.Name = Attr(oEl, "name")}
      Register(oSys, oEl, oParent, dicByName)
      For Each oChild In oEl.Elements()
        Select Case oChild.Name.LocalName
          Case "system"
            ReadSystem(oChild, oSys, dicByName, lLinks)
          Case "piperun"
            Dim oRun As New PipeRun With {.Name = Attr(oChild, "name"),
              .NPD = New NominalDiameter(Val(Attr(oChild, "npd")), Attr(oChild, "units")),
              .FlowDirection = CType(Val(Attr(oChild, "flow")), FlowDirectionType)}
            Register(oRun, oChild, oSys, dicByName)
            For Each oFeat In oChild.Elements("feature")
              Dim f As New PipeStraightFeature With {.Name = Attr(oFeat, "name"), .Run = oRun,
                .StartLocation = ParsePos(Attr(oFeat, "start")), .EndLocation = ParsePos(Attr(oFeat, "end"))}
              Register(f, oFeat, Nothing, dicByName)
            Next
          Case "member"
            Dim m As New MemberPart With {.Name = Attr(oChild, "name"),
              .StartPoint = ParsePos(Attr(oChild, "start")), .EndPoint = ParsePos(Attr(oChild, "end")),
              .CardinalPoint = CInt(Val(Attr(oChild, "cp"))), .BetaAngle = Val(Attr(oChild, "beta")) * Math.PI / 180,
              .SectionName = Attr(oChild, "section"), .SectionWidth = Val(Attr(oChild, "width")),
              .SectionDepth = Val(Attr(oChild, "depth"))}
            Dim o = ParsePos(Attr(oChild, "orient"))
            m.OrientationVector = New Vector(o.X, o.Y, o.Z)
            Register(m, oChild, oSys, dicByName)
          Case "support"
            Dim s As New DesignSupport(oSys, ParsePos(Attr(oChild, "position")), ParseVec(Attr(oChild, "x")), ParseVec(Attr(oChild, "y")), ParseVec(Attr(oChild, "z")))
            s.Name = Attr(oChild, "name")
            Register(s, oChild, Nothing, dicByName)
            For Each oComp In oChild.Elements("component")
              Dim c = s.AddSupportComponent(GetPart(Attr(oComp, "part")), ParsePos(Attr(oComp, "position")))
              ReadInterfaces(c, oComp)
            Next
            Dim sSupported = Attr(oChild, "supported"), sSupporting = Attr(oChild, "supporting")
            lLinks.Add(Sub()
                         For Each n In sSupported.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                           s.Supported.Add(dicByName(n))
                         Next
                         For Each n In sSupporting.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                           s.Supporting.Add(dicByName(n))
                         Next
                       End Sub)
        End Select
      Next
      Return oSys
    End Function

    Private Shared Sub Register(oBo As BusinessObject, oEl As XElement, oParent As ModelSystem, dicByName As Dictionary(Of String, BusinessObject))
      SetID(oBo, oEl)
      For Each sIf In Attr(oEl, "interfaces").Split({" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
        oBo.AddInterface(sIf)
      Next
      ReadInterfaces(oBo, oEl)
      dicByName(oBo.Name) = oBo
      If oParent IsNot Nothing Then oParent.Children.Add(CType(oBo, ISystemChild))
      If Not Objects.Contains(oBo) Then Objects.Add(oBo)
    End Sub

    Private Shared Sub SetID(oBo As BusinessObject, oEl As XElement)
      Dim sID = Attr(oEl, "id")
      If sID.Length > 0 Then oBo.ObjectID = sID
    End Sub

    Private Shared Sub ReadInterfaces(oBo As BusinessObject, oEl As XElement)
      For Each oIf In oEl.Elements("interface")
        Dim sIf = Attr(oIf, "name")
        oBo.AddInterface(sIf)
        For Each oProp In oIf.Elements("prop")
          Dim sType = Attr(oProp, "type")
          If sType.Length > 0 Then Schema(sIf & "." & Attr(oProp, "name")) = ParseType(sType)
          Dim sValue As String = oProp.Value
          Dim oValue As Object = sValue
          Select Case PropertyType(sIf, Attr(oProp, "name"), Nothing)
            Case SP3DPropType.DoubleProperty
              oValue = Double.Parse(sValue, Globalization.CultureInfo.InvariantCulture)
            Case SP3DPropType.BooleanProperty
              oValue = Boolean.Parse(sValue)
            Case SP3DPropType.IntegerProperty
              oValue = Integer.Parse(sValue)
          End Select
          oBo.SetPropertyValue(oValue, sIf, Attr(oProp, "name"))
        Next
      Next
    End Sub

    Private Shared Function ParseType(s As String) As SP3DPropType
      Select Case s.ToLower()
        Case "double" : Return SP3DPropType.DoubleProperty
        Case "boolean" : Return SP3DPropType.BooleanProperty
        Case "integer" : Return SP3DPropType.IntegerProperty
        Case Else : Return SP3DPropType.StringProperty
      End Select
    End Function

    ''' <summary>The type the schema gives the property, else the type of the value.</summary>
    Friend Shared Function PropertyType(sInterface As String, sName As String, oValue As Object) As SP3DPropType
      Dim eType As SP3DPropType
      If Schema.TryGetValue(sInterface & "." & sName, eType) Then Return eType
      If TypeOf oValue Is Double OrElse TypeOf oValue Is Single Then Return SP3DPropType.DoubleProperty
      If TypeOf oValue Is Boolean Then Return SP3DPropType.BooleanProperty
      If TypeOf oValue Is Integer OrElse TypeOf oValue Is Short OrElse TypeOf oValue Is Long Then Return SP3DPropType.IntegerProperty
      Return SP3DPropType.StringProperty
    End Function

    Private Shared Function Attr(oEl As XElement, sName As String) As String
      If oEl Is Nothing OrElse oEl.Attribute(sName) Is Nothing Then Return ""
      Return oEl.Attribute(sName).Value
    End Function

    Friend Shared Function ParsePos(s As String) As Position
      Dim d = s.Split({" "c, ","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(t) Double.Parse(t, Globalization.CultureInfo.InvariantCulture)).ToArray()
      If d.Length < 3 Then Return New Position()
      Return New Position(d(0), d(1), d(2))
    End Function

    Private Shared Function ParseVec(s As String) As Vector
      Dim p = ParsePos(s)
      Return New Vector(p.X, p.Y, p.Z)
    End Function

    ''' <summary>An object of the model by ObjectID; an unknown ID throws.</summary>
    Public Shared Function Find(sID As String) As BusinessObject
      For Each o In Objects
        If Not o.Deleted AndAlso String.Equals(o.ObjectID, sID, StringComparison.OrdinalIgnoreCase) Then Return o
      Next
      Throw New ArgumentException("Object not found: " & sID)
    End Function

    Friend Shared Function GetPart(sName As String) As Part
      Dim p As Part = Nothing
      If Not Parts.TryGetValue(sName, p) Then Throw New ArgumentException("Part not found in catalog: " & sName)
      Return p
    End Function

    Friend Shared Sub Add(oBo As BusinessObject)
      Objects.Add(oBo)
      Made.Add(oBo)
      RaiseEvent Changed()
    End Sub

    Friend Shared Sub Remove(oBo As BusinessObject)
      If oBo.Deleted Then Exit Sub
      oBo.Deleted = True
      Removed.Add(oBo)
      RaiseEvent Changed()
    End Sub

    Friend Shared Sub Commit()
      Made.Clear()
      Removed.Clear()
    End Sub

    ''' <summary>Deletes what was made since the last commit and brings back what was deleted.</summary>
    Friend Shared Sub Abort()
      For Each o In Made
        o.Deleted = True
        Objects.Remove(o)
      Next
      For Each o In Removed
        o.Deleted = False
      Next
      Commit()
      RaiseEvent Changed()
    End Sub
  End Class

  Public Class BOMoniker
    Friend ReadOnly Target As BusinessObject
    Friend Sub New(oBo As BusinessObject)
      Target = oBo
    End Sub
  End Class

  Public Class SP3DConnection
    Public ReadOnly Property MetadataMgr As New MetadataManager
    Public Overridable Function GetBOMonikerFromDbIdentifier(sID As String) As BOMoniker
      Return New BOMoniker(ModelFile.Find(sID))
    End Function
    Public Function WrapSP3DBO(oMoniker As BOMoniker) As BusinessObject
      Return oMoniker.Target
    End Function
  End Class

  Public Class Model
    Inherits SP3DConnection
    ''' <summary>The root of the plant's system tree.</summary>
    Public ReadOnly Property RootSystem As ModelSystem
      Get
        Return ModelFile.RootSystem
      End Get
    End Property
  End Class

  Public Class Catalog
    Inherits SP3DConnection
    Public Overrides Function GetBOMonikerFromDbIdentifier(sID As String) As BOMoniker
      For Each p In ModelFile.Parts.Values
        If String.Equals(p.ObjectID, sID, StringComparison.OrdinalIgnoreCase) Then Return New BOMoniker(p)
      Next
      Throw New ArgumentException("Catalog object not found: " & sID)
    End Function
  End Class

  Public Class Plant
    Public ReadOnly Property Name As String
      Get
        Return ModelFile.PlantName
      End Get
    End Property
    Public ReadOnly PlantModel As New Model
    Public ReadOnly PlantCatalog As New Catalog
  End Class

  Public Class Site
    Inherits SP3DConnection
    Public ReadOnly ActivePlant As New Plant
  End Class

  Public Class SiteManager
    Public ReadOnly Property ActiveSite As New Site
    Public ReadOnly Property Sites As ReadOnlyCollection(Of Site)
      Get
        Return New ReadOnlyCollection(Of Site)({ActiveSite})
      End Get
    End Property
    Public Function ConnectSite() As Site
      Return ActiveSite
    End Function
  End Class

  Public Class CodelistItem
    Public ReadOnly Name, DisplayName, ShortDisplayName As String
    Public ReadOnly Value As Integer
    Public Sub New(sName As String, sDisplay As String, iValue As Integer)
      Name = sName
      DisplayName = If(sDisplay.Length > 0, sDisplay, sName)
      ShortDisplayName = Name
      Value = iValue
    End Sub
  End Class

  Public Class CodelistInformation
    Public ReadOnly CodelistMembers As ReadOnlyCollection(Of CodelistItem)
    Public Sub New(oItems As IList(Of CodelistItem))
      CodelistMembers = New ReadOnlyCollection(Of CodelistItem)(oItems)
    End Sub
  End Class

  Public Class MetadataManager
    ''' <summary>A codelist of the model file by name; an unknown one throws.</summary>
    Public Function GetCodelistInfo(sName As String, sNamespace As String) As CodelistInformation
      Dim oInfo As CodelistInformation = Nothing
      If Not ModelFile.Codelists.TryGetValue(sName, oInfo) Then Throw New ArgumentException("Unknown codelist: " & sName)
      Return oInfo
    End Function
  End Class

  Public Class ErrorLogger
    Public ReadOnly Entries As New List(Of String)
    ''' <summary>
    ''' This stub ignores the level, the three extra text arguments and the code, and keeps only
    ''' source, method and text in Entries and the trace output, whereas the SP3D error logger
    ''' records each entry with its level in its own error log.
    ''' </summary>
    Public Sub Log(iLevel As Integer, sSource As String, sText As String, sArg1 As String, sMethod As String, sArg2 As String, sArg3 As String, iCode As Integer)
      Entries.Add(sSource & " " & sMethod & ": " & sText)
      System.Diagnostics.Trace.WriteLine(Entries.Last())
    End Sub
  End Class

  Public Enum UnitType
    Distance = 1
    Angle = 2
  End Enum

  Public Enum UnitName
    UNIT_NOT_SET = -100
    DISTANCE_METER = 1
    DISTANCE_MILLIMETER = 2
    DISTANCE_INCH = 3
    ANGLE_RADIAN = 10
    ANGLE_DEGREE = 11
  End Enum

  Public Class UOMManager
    ''' <summary>Reads a value with an optional unit (m, mm, in, deg, rad) into the database unit
    ''' (metre, radian).</summary>
    Public Function ParseUnit(eType As UnitType, sText As String) As Double
      Dim m = Text.RegularExpressions.Regex.Match(sText.Trim(), "^([-+0-9.eE]+)\s*([a-zA-Z]*)$")
      If Not m.Success Then Throw New FormatException("Not a value: " & sText)
      Dim d = Double.Parse(m.Groups(1).Value, Globalization.CultureInfo.InvariantCulture)
      Select Case m.Groups(2).Value.ToLower()
        Case "", "m", "rad" : Return d
        Case "mm" : Return d / 1000
        Case "in" : Return d * 0.0254
        Case "deg" : Return d * Math.PI / 180
        Case Else : Throw New FormatException("Unknown unit: " & m.Groups(2).Value)
      End Select
    End Function
  End Class

  Public NotInheritable Class MiddleServiceProvider
    Public Shared ReadOnly SiteMgr As New SiteManager
    Public Shared ReadOnly ErrorLogger As New ErrorLogger
    Public Shared ReadOnly UOMMgr As New UOMManager
  End Class

End Namespace
