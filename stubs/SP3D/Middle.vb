' Stand-in for the SP3D API (Ingr.SP3D.Common.Middle): the host CAD system cannot be had here.
' Business objects live in memory, filled from the model file (Services.ModelFile); every value
' comes from that file or from what the program did.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle.Services

Namespace Ingr.SP3D.Common.Middle

  Public Class BusinessObject
    Public Name As String = ""
    Friend ReadOnly Interfaces As New Dictionary(Of String, Dictionary(Of String, Object))(StringComparer.OrdinalIgnoreCase)
    Private mObjectID As String = "{" & Guid.NewGuid().ToString().ToUpper() & "}"
    Friend Deleted As Boolean

    Public Property ObjectID As String
      Get
        Return mObjectID
      End Get
      Friend Set(value As String)
        mObjectID = value
      End Set
    End Property

    Public Overrides Function ToString() As String
      If Deleted Then Throw New InvalidOperationException("Object was deleted: " & mObjectID)
      Return Name
    End Function

    Friend Sub AddInterface(sInterface As String)
      If Not Interfaces.ContainsKey(sInterface) Then Interfaces.Add(sInterface, New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase))
    End Sub

    Public Function SupportsInterface(sInterface As String) As Boolean
      Return Interfaces.ContainsKey(sInterface)
    End Function

    Private Function Props(sInterface As String) As Dictionary(Of String, Object)
      Dim d As Dictionary(Of String, Object) = Nothing
      If Not Interfaces.TryGetValue(sInterface, d) Then
        Throw New ArgumentException(Name & " does not support interface " & sInterface)
      End If
      Return d
    End Function

    ''' <summary>An unset property of a supported interface reads as empty, typed by the schema.</summary>
    Public Function GetPropertyValue(sInterface As String, sName As String) As PropertyValue
      Dim oValue As Object = Nothing
      Props(sInterface).TryGetValue(sName, oValue)
      Return PropertyValue.Create(ModelFile.PropertyType(sInterface, sName, oValue), oValue)
    End Function

    Public Sub SetPropertyValue(value As Object, sInterface As String, sName As String)
      Dim d = Props(sInterface)
      Select Case ModelFile.PropertyType(sInterface, sName, value)
        Case SP3DPropType.DoubleProperty
          d(sName) = CDbl(value)
        Case SP3DPropType.BooleanProperty
          d(sName) = CBool(value)
        Case SP3DPropType.IntegerProperty
          d(sName) = CInt(value)
        Case Else
          d(sName) = CStr(value)
      End Select
    End Sub

    ''' <summary>
    ''' Every relation and role gives an empty collection in this stub, whereas SP3D returns the
    ''' objects related to this one through the named relationship and role.
    ''' </summary>
    Public Overridable Function GetRelationship(sRelation As String, sRole As String) As RelationCollection
      Return New RelationCollection(New List(Of BusinessObject))
    End Function

    ''' <summary>Removes the object from the model; an Abort brings it back.</summary>
    Public Overridable Sub Delete()
      ModelFile.Remove(Me)
    End Sub
  End Class

  Public Class PropertyInfo
    Public PropertyType As SP3DPropType
  End Class

  Public Class PropertyValue
    Public PropertyInfo As New PropertyInfo
    Friend Shared Function Create(eType As SP3DPropType, oValue As Object) As PropertyValue
      Dim oRet As PropertyValue
      Select Case eType
        Case SP3DPropType.DoubleProperty
          oRet = New PropertyValueDouble With {.PropValue = If(oValue Is Nothing, CType(Nothing, Double?), CDbl(oValue))}
        Case SP3DPropType.BooleanProperty
          oRet = New PropertyValueBoolean With {.PropValue = oValue IsNot Nothing AndAlso CBool(oValue)}
        Case SP3DPropType.IntegerProperty
          oRet = New PropertyValueInt With {.PropValue = If(oValue Is Nothing, CType(Nothing, Integer?), CInt(oValue))}
        Case Else
          oRet = New PropertyValueString With {.PropValue = If(oValue Is Nothing, "", CStr(oValue))}
      End Select
      oRet.PropertyInfo.PropertyType = eType
      Return oRet
    End Function
  End Class

  Public Class PropertyValueDouble
    Inherits PropertyValue
    Public PropValue As Double?
    Public Overrides Function ToString() As String
      Return If(PropValue.HasValue, PropValue.Value.ToString(Globalization.CultureInfo.InvariantCulture), "")
    End Function
  End Class

  Public Class PropertyValueInt
    Inherits PropertyValue
    Public PropValue As Integer?
    Public Overrides Function ToString() As String
      Return If(PropValue.HasValue, PropValue.Value.ToString(), "")
    End Function
  End Class

  Public Class PropertyValueString
    Inherits PropertyValue
    Public PropValue As String = ""
    Public Overrides Function ToString() As String
      Return PropValue
    End Function
  End Class

  Public Class PropertyValueBoolean
    Inherits PropertyValue
    Public PropValue As Boolean
    Public Overrides Function ToString() As String
      Return PropValue.ToString()
    End Function
  End Class

  Public Class RelationCollection
    Public ReadOnly TargetObjects As ReadOnlyCollection(Of BusinessObject)
    Public Sub New(oTargets As IList(Of BusinessObject))
      TargetObjects = New ReadOnlyCollection(Of BusinessObject)(oTargets)
    End Sub
  End Class

  ''' <summary>A list of business objects that tells the host when it changes.</summary>
  Public Class BOCollection
    Inherits Collection(Of BusinessObject)
    Public Event Changed()
    Protected Overrides Sub InsertItem(index As Integer, item As BusinessObject)
      MyBase.InsertItem(index, item)
      RaiseEvent Changed()
    End Sub
    Protected Overrides Sub RemoveItem(index As Integer)
      MyBase.RemoveItem(index)
      RaiseEvent Changed()
    End Sub
    Protected Overrides Sub ClearItems()
      MyBase.ClearItems()
      RaiseEvent Changed()
    End Sub
  End Class

  Public Interface ISystemChild
  End Interface

  Public Interface ISystem
    ReadOnly Property SystemChildren As ReadOnlyCollection(Of ISystemChild)
  End Interface

  ''' <summary>A system of the model's system tree (area, pipeline, structure ...).</summary>
  Public Class ModelSystem
    Inherits BusinessObject
    Implements ISystem, ISystemChild
    Friend ReadOnly Children As New List(Of ISystemChild)
    Public ReadOnly Property SystemChildren As ReadOnlyCollection(Of ISystemChild) Implements ISystem.SystemChildren
      Get
        Return New ReadOnlyCollection(Of ISystemChild)(Children.Where(Function(c) Not CType(c, BusinessObject).Deleted).ToList())
      End Get
    End Property
  End Class

  Public Interface IPort
  End Interface

  Public Enum PortType
    PhysicalPort = 1
    LogicalPort = 2
  End Enum

  Public Class RangeBox
    Public Low As Position
    Public High As Position
    Public Sub New(oLow As Position, oHigh As Position)
      Low = oLow
      High = oHigh
    End Sub
  End Class

  Public Interface IRange
    ReadOnly Property Range As RangeBox
  End Interface

  Public Class Position
    Public X, Y, Z As Double
    Public Sub New()
    End Sub
    Public Sub New(x As Double, y As Double, z As Double)
      [Set](x, y, z)
    End Sub
    Public Sub New(oPos As Position)
      [Set](oPos.X, oPos.Y, oPos.Z)
    End Sub
    Public Sub [Set](x As Double, y As Double, z As Double)
      Me.X = x
      Me.Y = y
      Me.Z = z
    End Sub
    Public Sub [Get](ByRef x As Double, ByRef y As Double, ByRef z As Double)
      x = Me.X
      y = Me.Y
      z = Me.Z
    End Sub
    Public Function Offset(v As Vector) As Position
      Return New Position(X + v.X, Y + v.Y, Z + v.Z)
    End Function
    ''' <summary>The vector from oPos to this position.</summary>
    Public Function Subtract(oPos As Position) As Vector
      Return New Vector(X - oPos.X, Y - oPos.Y, Z - oPos.Z)
    End Function
    Public Function DistanceToPoint(oPos As Position) As Double
      Return Subtract(oPos).Length
    End Function
    Public Overrides Function ToString() As String
      Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0:0.###}, {1:0.###}, {2:0.###})", X, Y, Z)
    End Function
  End Class

  Public Class Vector
    Public X, Y, Z As Double
    Public Sub New()
    End Sub
    Public Sub New(x As Double, y As Double, z As Double)
      [Set](x, y, z)
    End Sub
    Public Sub New(v As Vector)
      [Set](v.X, v.Y, v.Z)
    End Sub
    Public Sub [Set](x As Double, y As Double, z As Double)
      Me.X = x
      Me.Y = y
      Me.Z = z
    End Sub
    ''' <summary>Setting scales the vector to a signed length: a negative one reverses it, a zero
    ''' vector stays zero.</summary>
    Public Property Length As Double
      Get
        Return Math.Sqrt(X * X + Y * Y + Z * Z)
      End Get
      Set(value As Double)
        Dim d As Double = Length
        If d = 0 Then Exit Property
        [Set](X / d * value, Y / d * value, Z / d * value)
      End Set
    End Property
    Public Function Cross(v As Vector) As Vector
      Return New Vector(Y * v.Z - Z * v.Y, Z * v.X - X * v.Z, X * v.Y - Y * v.X)
    End Function
    Public Function Dot(v As Vector) As Double
      Return X * v.X + Y * v.Y + Z * v.Z
    End Function
    ''' <summary>Angle from this vector to v, turning about normal, from 0 to 2 pi.</summary>
    Public Function Angle(v As Vector, normal As Vector) As Double
      Dim dAngle As Double = Math.Atan2(Cross(v).Dot(normal) / Math.Max(normal.Length, Double.Epsilon), Dot(v))
      If dAngle < 0 Then dAngle += 2 * Math.PI
      Return dAngle
    End Function
  End Class

  ''' <summary>4x4 transform of column vectors: a point p becomes M * p.</summary>
  Public Class Matrix4X4
    Friend M(3, 3) As Double
    Public Sub New()
      For i As Integer = 0 To 3
        M(i, i) = 1
      Next
    End Sub
    Private Sub Apply(oLeft As Double(,))
      Dim r(3, 3) As Double
      For i As Integer = 0 To 3
        For j As Integer = 0 To 3
          For k As Integer = 0 To 3
            r(i, j) += oLeft(i, k) * M(k, j)
          Next
        Next
      Next
      M = r
    End Sub
    Public Sub Translate(v As Vector)
      Dim t(3, 3) As Double
      For i As Integer = 0 To 3
        t(i, i) = 1
      Next
      t(0, 3) = v.X
      t(1, 3) = v.Y
      t(2, 3) = v.Z
      Apply(t)
    End Sub
    ''' <summary>Rotates by dAngle (radians, right hand) about an axis through the origin.</summary>
    Public Sub Rotate(dAngle As Double, axis As Vector)
      Dim a As New Vector(axis)
      a.Length = 1
      Dim c As Double = Math.Cos(dAngle), s As Double = Math.Sin(dAngle), t As Double = 1 - c
      Dim r(3, 3) As Double
      r(0, 0) = t * a.X * a.X + c : r(0, 1) = t * a.X * a.Y - s * a.Z : r(0, 2) = t * a.X * a.Z + s * a.Y
      r(1, 0) = t * a.X * a.Y + s * a.Z : r(1, 1) = t * a.Y * a.Y + c : r(1, 2) = t * a.Y * a.Z - s * a.X
      r(2, 0) = t * a.X * a.Z - s * a.Y : r(2, 1) = t * a.Y * a.Z + s * a.X : r(2, 2) = t * a.Z * a.Z + c
      r(3, 3) = 1
      Apply(r)
    End Sub
    Public Function Transform(p As Position) As Position
      Return New Position(M(0, 0) * p.X + M(0, 1) * p.Y + M(0, 2) * p.Z + M(0, 3),
                          M(1, 0) * p.X + M(1, 1) * p.Y + M(1, 2) * p.Z + M(1, 3),
                          M(2, 0) * p.X + M(2, 1) * p.Y + M(2, 2) * p.Z + M(2, 3))
    End Function
  End Class

End Namespace
