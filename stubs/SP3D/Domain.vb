' Stand-in for the SP3D API (support, route, structure and reference data namespaces): the host
' CAD system cannot be had here. Supports, components, pipe runs, features, members and catalog
' parts are plain in-memory objects of the model file (Services.ModelFile).
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
Imports Ingr.SP3D.Route.Middle

Namespace Ingr.SP3D.ReferenceData.Middle
  ''' <summary>A catalog part: BOM description, range around its origin, ports with offsets.</summary>
  Public Class Part
    Inherits BusinessObject
    Public BOMDescription As String = ""
    Public Low As New Position, High As New Position
    Public ReadOnly PortOffsets As New List(Of Tuple(Of String, Position))
  End Class
End Namespace

Namespace Ingr.SP3D.ReferenceData.Middle.Services
  Public Class CatalogBaseHelper
    Public Sub New(oConnection As SP3DConnection)
    End Sub
    ''' <summary>The catalog part of that name; an unknown name throws.</summary>
    Public Function GetPart(sName As String) As BusinessObject
      Return ModelFile.GetPart(sName)
    End Function
  End Class
End Namespace

Namespace Ingr.SP3D.Route.Middle
  Public Enum FlowDirectionType
    Undefined = 0
    Forward = 1
    Backward = 2
    Bidirectional = 3
  End Enum

  Public Class NominalDiameter
    Public ReadOnly Size As Double
    Public ReadOnly Units As String
    Public Sub New(dSize As Double, sUnits As String)
      Size = dSize
      Units = sUnits
    End Sub
  End Class

  Public Class PipeRun
    Inherits BusinessObject
    Implements ISystemChild
    Public NPD As NominalDiameter
    Public FlowDirection As FlowDirectionType
  End Class

  Public Class RouteFeature
    Inherits BusinessObject
    Public StartLocation As Position
    Public EndLocation As Position
    Friend Run As PipeRun
    ''' <summary>"PathSpecification"/"thePathSystemInfo" gives the feature's run.</summary>
    Public Overrides Function GetRelationship(sRelation As String, sRole As String) As RelationCollection
      If sRelation = "PathSpecification" AndAlso sRole = "thePathSystemInfo" AndAlso Run IsNot Nothing Then
        Return New RelationCollection(New List(Of BusinessObject) From {Run})
      End If
      Return MyBase.GetRelationship(sRelation, sRole)
    End Function
  End Class

  Public Class PipeStraightFeature
    Inherits RouteFeature
  End Class
End Namespace

Namespace Ingr.SP3D.Structure.Middle
  Public Class ProfilePart
    Inherits BusinessObject
    Public SectionName As String = ""
  End Class

  ''' <summary>A member along its placement line (at its cardinal point) with a rectangular
  ''' section of SectionWidth by SectionDepth.</summary>
  Public Class MemberPart
    Inherits ProfilePart
    Implements ISystemChild
    Public StartPoint As New Position, EndPoint As New Position
    Public CardinalPoint As Integer = 5
    Public BetaAngle As Double
    Public OrientationVector As New Vector(0, 0, 1)
    Public SectionWidth, SectionDepth As Double

    Public Sub GetEndPoints(ByRef oStart As Position, ByRef oEnd As Position)
      oStart = New Position(StartPoint)
      oEnd = New Position(EndPoint)
    End Sub

    ''' <summary>Cardinal points 1 to 9 of the section, from bottom left (1) to top right (9),
    ''' measured from the section's centre: across the member and along its orientation.</summary>
    Public Sub GetKeyPointCoordinates(iPoint As Integer, ByRef dAcross As Double, ByRef dUp As Double)
      dAcross = ((iPoint - 1) Mod 3 - 1) * SectionWidth / 2
      dUp = ((iPoint - 1) \ 3 - 1) * SectionDepth / 2
    End Sub
  End Class
End Namespace

Namespace Ingr.SP3D.Support.Middle
  Public Class Port
    Inherits BusinessObject
    Implements IPort
    Public Origin As Position
  End Class

  Public Class Support
    Inherits BusinessObject
    Implements IRange
    Friend ReadOnly Children As New List(Of BusinessObject)
    Public ReadOnly Property AssemblyChildren As ReadOnlyCollection(Of BusinessObject)
      Get
        Return New ReadOnlyCollection(Of BusinessObject)(Children.Where(Function(c) Not c.Deleted).ToList())
      End Get
    End Property
    Public Overridable ReadOnly Property Range As RangeBox Implements IRange.Range
      Get
        Dim lPos As New List(Of Position)
        For Each c As SupportComponent In AssemblyChildren
          lPos.Add(c.Range.Low)
          lPos.Add(c.Range.High)
        Next
        Return Box(lPos)
      End Get
    End Property
    Friend Shared Function Box(lPos As IEnumerable(Of Position)) As RangeBox
      Return New RangeBox(New Position(lPos.Min(Function(p) p.X), lPos.Min(Function(p) p.Y), lPos.Min(Function(p) p.Z)),
                          New Position(lPos.Max(Function(p) p.X), lPos.Max(Function(p) p.Y), lPos.Max(Function(p) p.Z)))
    End Function
    ''' <summary>"AssemblyHierarchy"/"IsChildOf" gives the support's components.</summary>
    Public Overrides Function GetRelationship(sRelation As String, sRole As String) As RelationCollection
      If sRelation = "AssemblyHierarchy" AndAlso sRole = "IsChildOf" Then Return New RelationCollection(AssemblyChildren)
      Return MyBase.GetRelationship(sRelation, sRole)
    End Function
  End Class

  Public Class DesignSupport
    Inherits Support
    Implements ISystemChild
    Private Shared iCount As Integer
    Public SupportPosition As Position
    Private mX, mY, mZ As Vector
    Friend ReadOnly Supported As New List(Of BusinessObject)
    Friend ReadOnly Supporting As New List(Of BusinessObject)

    Friend Sub New(oSystem As ModelSystem, oPos As Position, vX As Vector, vY As Vector, vZ As Vector)
      SupportPosition = oPos
      mX = vX : mY = vY : mZ = vZ
      AddInterface("IJHgrDesignSupport")
      AddInterface("IJHgrSupport")
      AddInterface("IJHgr3rdParty")
      If oSystem IsNot Nothing Then oSystem.Children.Add(Me)
    End Sub

    ''' <summary>Adds a new support at oPos to the system, supporting the features: its X axis
    ''' along the first feature, Z up.</summary>
    Public Sub New(oSystem As BusinessObject, oFeatures As IEnumerable(Of RouteFeature), oChildren As IEnumerable(Of BusinessObject), oPos As Position)
      Me.New(CType(oSystem, ModelSystem), New Position(oPos), New Vector(1, 0, 0), New Vector(0, 1, 0), New Vector(0, 0, 1))
      iCount += 1
      Name = "DesignSupport-" & iCount
      Supported.AddRange(oFeatures)
      Supporting.AddRange(oChildren)
      If Supported.Count > 0 Then
        Dim f = CType(Supported(0), RouteFeature)
        mX = f.EndLocation.Subtract(f.StartLocation)
        mX.Length = 1
        If Math.Abs(mX.Z) > 0.999 Then mY = New Vector(0, 1, 0) Else mY = New Vector(0, 0, 1).Cross(mX)
        mY.Length = 1
        mZ = mX.Cross(mY)
      End If
      ModelFile.Add(Me)
    End Sub

    Public ReadOnly Property XAxis As Vector
      Get
        Return New Vector(mX)
      End Get
    End Property
    Public ReadOnly Property YAxis As Vector
      Get
        Return New Vector(mY)
      End Get
    End Property
    Public ReadOnly Property ZAxis As Vector
      Get
        Return New Vector(mZ)
      End Get
    End Property
    Public ReadOnly Property SupportedObjects As ReadOnlyCollection(Of BusinessObject)
      Get
        Return New ReadOnlyCollection(Of BusinessObject)(Supported)
      End Get
    End Property
    Public ReadOnly Property SupportingObjects As ReadOnlyCollection(Of BusinessObject)
      Get
        Return New ReadOnlyCollection(Of BusinessObject)(Supporting)
      End Get
    End Property
    ''' <summary>The name of the run of the first supported feature, empty without one.</summary>
    Public ReadOnly Property PrimaryRunName As String
      Get
        For Each o In Supported
          Dim oRel = o.GetRelationship("PathSpecification", "thePathSystemInfo")
          If oRel.TargetObjects.Count > 0 Then Return oRel.TargetObjects(0).ToString()
        Next
        Return ""
      End Get
    End Property
    Public Overrides ReadOnly Property Range As RangeBox
      Get
        Dim lPos As New List(Of Position) From {SupportPosition}
        If AssemblyChildren.Count > 0 Then lPos.AddRange({MyBase.Range.Low, MyBase.Range.High})
        Return Box(lPos)
      End Get
    End Property

    Public Sub SetUserDefinedName(sName As String)
      Name = sName
    End Sub

    ''' <summary>Makes a component of the catalog part with its origin, ports and range placed at
    ''' oPos, and adds it to the support.</summary>
    Public Function AddSupportComponent(oPart As BusinessObject, oPos As Position, Optional oPos2 As Position = Nothing) As SupportComponent
      Dim c As New SupportComponent(CType(oPart, Part), oPos)
      Children.Add(c)
      ModelFile.Add(c)
      Return c
    End Function
  End Class

  Public Class SupportComponent
    Inherits BusinessObject
    Implements IRange
    Public ReadOnly BOMDescription As String
    Public ReadOnly Part As Part
    Private mOrigin As Position
    Private mCorners As New List(Of Position)
    Private ReadOnly mPorts As New List(Of Port)

    Friend Sub New(oPart As Part, oPos As Position)
      Part = oPart
      Name = oPart.Name
      BOMDescription = oPart.BOMDescription
      For Each kv In oPart.Interfaces
        AddInterface(kv.Key)
        For Each p In kv.Value
          Interfaces(kv.Key)(p.Key) = p.Value
        Next
      Next
      AddInterface("IJHgrSupportComponent")
      AddInterface("IJHgr3rdParty")
      mOrigin = New Position(oPos)
      For Each x In {oPart.Low.X, oPart.High.X}
        For Each y In {oPart.Low.Y, oPart.High.Y}
          For Each z In {oPart.Low.Z, oPart.High.Z}
            mCorners.Add(New Position(oPos.X + x, oPos.Y + y, oPos.Z + z))
          Next
        Next
      Next
      For Each t In oPart.PortOffsets
        Dim p As New Port With {.Name = t.Item1, .Origin = oPos.Offset(t.Item2.Subtract(New Position))}
        p.AddInterface("IJHgrPort")
        p.SetPropertyValue(t.Item1, "IJHgrPort", "Name")
        mPorts.Add(p)
      Next
    End Sub

    Public ReadOnly Property Origin As Position
      Get
        Return New Position(mOrigin)
      End Get
    End Property

    Public ReadOnly Property Range As RangeBox Implements IRange.Range
      Get
        Return Support.Box(mCorners)
      End Get
    End Property

    ''' <summary>
    ''' eType is ignored in this stub, which returns every port of the component, whereas SP3D
    ''' returns only the component's connectable ports of the given port type.
    ''' </summary>
    Public Function GetConnectablePorts(eType As PortType) As ReadOnlyCollection(Of IPort)
      Return New ReadOnlyCollection(Of IPort)(mPorts.Cast(Of IPort)().ToList())
    End Function

    ''' <summary>Moves the component's origin, ports and range.</summary>
    Public Sub Transform(oMatrix As Matrix4X4)
      mOrigin = oMatrix.Transform(mOrigin)
      mCorners = mCorners.Select(Function(p) oMatrix.Transform(p)).ToList()
      For Each p In mPorts
        p.Origin = oMatrix.Transform(p.Origin)
      Next
    End Sub
  End Class
End Namespace
