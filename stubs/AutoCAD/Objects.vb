' Stand-in for the AutoCAD host (Autodesk.AutoCAD.DatabaseServices): the kinds of objects a drawing
' holds (block table and records, dictionaries and Xrecords, points, blocks with attributes,
' lightweight polylines with their offset, crossing and closest-point geometry).
Imports System.Globalization
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum DxfCode
        Text = 1
        Real = 40
        Int16 = 70
        Int32 = 90
    End Enum

    Public Enum Intersect
        OnBothOperands = 0
        ExtendThis = 1
        ExtendArgument = 2
        ExtendBoth = 3
    End Enum

    Public Structure TypedValue
        Public ReadOnly Property TypeCode As Short
        Public ReadOnly Property Value As Object
        ''' <summary>The value is kept in the type that its DXF group code stands for.</summary>
        Public Sub New(ByVal typeCode As Integer, ByVal value As Object)
            Me.TypeCode = CShort(typeCode)
            ' AutoCAD's TypedValue stores the value as passed, but here it is converted by group
            ' code. So (40, 5) holds the Double 5.0, and (70, "x") throws InvalidCastException in
            ' the constructor.
            Select Case typeCode
                Case 10 To 59, 140 To 149, 1010 To 1059 : Me.Value = CDbl(value)
                Case 60 To 79, 170 To 179, 270 To 289, 1070 : Me.Value = CShort(value)
                Case 90 To 99, 1071 : Me.Value = CInt(value)
                Case Else : Me.Value = CStr(value)
            End Select
        End Sub
    End Structure

    Public Class ResultBuffer
        Private ReadOnly m_Values As New List(Of TypedValue)
        Public Sub Add(ByVal value As TypedValue)
            m_Values.Add(value)
        End Sub
        Public Function AsArray() As TypedValue()
            Return m_Values.ToArray()
        End Function
    End Class

    Public Class BlockTable
        Inherits DBObject
        ''' <summary>The id of the block table record of that name; KeyNotFound when there is none.</summary>
        Default Public ReadOnly Property Item(ByVal key As String) As ObjectId
            Get
                Dim r As BlockTableRecord = Children(Of BlockTableRecord)().Find(Function(b) String.Equals(b.Name, key, StringComparison.OrdinalIgnoreCase))
                If r Is Nothing Then Throw New Runtime.Exception(ErrorStatus.KeyNotFound, key)
                Return r.ObjectId
            End Get
        End Property
    End Class

    ''' <summary>A block definition, or model space; its entities are the objects it owns.</summary>
    Public Class BlockTableRecord
        Inherits DBObject
        Implements IEnumerable(Of ObjectId)
        Public Const ModelSpace As String = "*Model_Space"
        Public Property Name As String

        Public Function AppendEntity(ByVal entity As Entity) As ObjectId
            ' There is no check that this record is open for write or that the entity is not
            ' already in a database. AutoCAD rejects those cases with eNotOpenForWrite or
            ' eAlreadyInDb, while here an entity that was already added is added again under a new
            ' handle.
            Return m_Db.AddObject(entity, m_Handle).ObjectId
        End Function
        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return Children(Of Entity)().Select(Function(o) o.ObjectId).GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
        Friend Overrides Sub WriteTo(ByVal e As XElement)
            e.SetAttributeValue("name", Name)
        End Sub
        Friend Overrides Sub ReadFrom(ByVal e As XElement)
            Name = Geo.Attr(e, "name")
        End Sub
    End Class

    Public Class DBDictionary
        Inherits DBObject
        Private ReadOnly m_Entries As New List(Of KeyValuePair(Of String, Long))

        Private Function IndexOf(ByVal key As String) As Integer
            Return m_Entries.FindIndex(Function(p) String.Equals(p.Key, key, StringComparison.OrdinalIgnoreCase))
        End Function
        ''' <summary>Throws KeyNotFound when no live entry has the name.</summary>
        Public Function GetAt(ByVal entryName As String) As ObjectId
            Dim i As Integer = IndexOf(entryName)
            If i < 0 OrElse Resolve(m_Entries(i).Value) Is Nothing OrElse Resolve(m_Entries(i).Value).m_Erased Then
                Throw New Runtime.Exception(ErrorStatus.KeyNotFound, entryName)
            End If
            Return New ObjectId(m_Db, m_Entries(i).Value)
        End Function
        ''' <summary>Adds the object to the drawing under this dictionary; an entry of the same name is replaced.</summary>
        Public Function SetAt(ByVal searchKey As String, ByVal newValue As DBObject) As ObjectId
            If newValue.m_Db Is Nothing Then m_Db.AddObject(newValue, m_Handle)
            Dim i As Integer = IndexOf(searchKey)
            If i >= 0 Then
                Dim old As DBObject = Resolve(m_Entries(i).Value)
                If old IsNot Nothing AndAlso old IsNot newValue Then old.Erase()
                m_Entries(i) = New KeyValuePair(Of String, Long)(searchKey, newValue.m_Handle)
            Else
                m_Entries.Add(New KeyValuePair(Of String, Long)(searchKey, newValue.m_Handle))
            End If
            Return newValue.ObjectId
        End Function
        Friend Overrides Sub WriteTo(ByVal e As XElement)
            For Each p In m_Entries
                e.Add(New XElement("Entry", New XAttribute("name", p.Key), New XAttribute("handle", p.Value.ToString("X"))))
            Next
        End Sub
        Friend Overrides Sub ReadFrom(ByVal e As XElement)
            For Each x As XElement In e.Elements("Entry")
                m_Entries.Add(New KeyValuePair(Of String, Long)(x.Attribute("name").Value, Long.Parse(x.Attribute("handle").Value, NumberStyles.HexNumber)))
            Next
        End Sub
    End Class

    Public Class Xrecord
        Inherits DBObject
        Public Property Data As ResultBuffer
        Friend Overrides Sub WriteTo(ByVal e As XElement)
            If Data Is Nothing Then Return
            For Each v As TypedValue In Data.AsArray()
                e.Add(New XElement("Value", New XAttribute("code", v.TypeCode), New XAttribute("value", Convert.ToString(v.Value, CultureInfo.InvariantCulture))))
            Next
        End Sub
        Friend Overrides Sub ReadFrom(ByVal e As XElement)
            Data = New ResultBuffer
            For Each x As XElement In e.Elements("Value")
                Dim code As Integer = CInt(x.Attribute("code").Value)
                Dim text As String = x.Attribute("value").Value
                Data.Add(New TypedValue(code, If(code < 10, CObj(text), CObj(Double.Parse(text, CultureInfo.InvariantCulture)))))
            Next
        End Sub
    End Class

    Public Class DBPoint
        Inherits Entity
        Public Property Position As Point3d
        Friend Sub New()
        End Sub
        Public Sub New(ByVal position As Point3d)
            Me.Position = position
        End Sub
        Friend Overrides Sub WriteTo(ByVal e As XElement)
            e.SetAttributeValue("position", Geo.FormatPoint(Position))
        End Sub
        Friend Overrides Sub ReadFrom(ByVal e As XElement)
            Position = Geo.ParsePoint(e.Attribute("position").Value)
        End Sub
    End Class

    ''' <summary>An inserted block; its attribute references are the objects it owns.</summary>
    Public Class BlockReference
        Inherits Entity
        Public Property Position As Point3d
        Private m_BlockHandle As Long
        Friend Sub New()
        End Sub
        Public Sub New(ByVal position As Point3d, ByVal blockTableRecord As ObjectId)
            Me.Position = position
            m_BlockHandle = blockTableRecord.m_Handle
        End Sub
        Public ReadOnly Property AttributeCollection As AttributeCollection
            Get
                Return New AttributeCollection(Me)
            End Get
        End Property
        Friend Overrides Sub WriteTo(ByVal e As XElement)
            e.SetAttributeValue("position", Geo.FormatPoint(Position))
            e.SetAttributeValue("block", m_BlockHandle.ToString("X"))
        End Sub
        Friend Overrides Sub ReadFrom(ByVal e As XElement)
            Position = Geo.ParsePoint(e.Attribute("position").Value)
            m_BlockHandle = Long.Parse(e.Attribute("block").Value, NumberStyles.HexNumber)
        End Sub
    End Class

    Public Class AttributeCollection
        Implements IEnumerable(Of ObjectId)
        Private ReadOnly m_Owner As BlockReference
        Friend Sub New(ByVal owner As BlockReference)
            m_Owner = owner
        End Sub
        Public Function AppendAttribute(ByVal attribute As AttributeReference) As ObjectId
            Return m_Owner.m_Db.AddObject(attribute, m_Owner.m_Handle).ObjectId
        End Function
        Public ReadOnly Property Count As Integer
            Get
                Return m_Owner.Children(Of AttributeReference)().Count
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return m_Owner.Children(Of AttributeReference)().Select(Function(a) a.ObjectId).GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class DBText
        Inherits Entity
        Public Property Position As Point3d
        Public Property Rotation As Double
        Public Property Height As Double
        Public Property TextString As String = ""
        Friend Overrides Sub WriteTo(ByVal e As XElement)
            e.SetAttributeValue("position", Geo.FormatPoint(Position))
            e.SetAttributeValue("rotation", Geo.Num(Rotation))
            e.SetAttributeValue("height", Geo.Num(Height))
            e.SetAttributeValue("text", TextString)
        End Sub
        Friend Overrides Sub ReadFrom(ByVal e As XElement)
            Position = Geo.ParsePoint(Geo.Attr(e, "position", "0,0,0"))
            Rotation = Geo.AttrNum(e, "rotation")
            Height = Geo.AttrNum(e, "height")
            TextString = Geo.Attr(e, "text", "")
        End Sub
    End Class

    Public Class AttributeDefinition
        Inherits DBText
        Public Property Tag As String = ""
        Public Property FieldLength As Integer
        Friend Overrides Sub WriteTo(ByVal e As XElement)
            MyBase.WriteTo(e)
            e.SetAttributeValue("tag", Tag)
            e.SetAttributeValue("fieldLength", FieldLength)
        End Sub
        Friend Overrides Sub ReadFrom(ByVal e As XElement)
            MyBase.ReadFrom(e)
            Tag = Geo.Attr(e, "tag", "")
            FieldLength = CInt(Geo.AttrNum(e, "fieldLength"))
        End Sub
    End Class

    Public Class AttributeReference
        Inherits AttributeDefinition
        ''' <summary>Takes the definition's text properties; the only transform used is the identity.</summary>
        Public Sub SetAttributeFromBlock(ByVal attDef As AttributeDefinition, ByVal blockTransform As Matrix3d)
            ' blockTransform is never read, so the position is copied untransformed. AutoCAD
            ' transforms the definition's geometry by the block's matrix.
            Position = attDef.Position
            Rotation = attDef.Rotation
            Height = attDef.Height
            TextString = attDef.TextString
            Tag = attDef.Tag
            FieldLength = attDef.FieldLength
        End Sub
    End Class

    ''' <summary>A lightweight polyline of straight segments at one elevation.</summary>
    Public Class Polyline
        Inherits Entity
        Friend ReadOnly m_Vertices As New List(Of Point2d)
        Public Property Elevation As Double

        ''' <summary>One curve, offset by the distance to the right of the direction of travel
        ''' (left for a negative distance); neighbouring offset segments meet at their crossing.</summary>
        Public Function GetOffsetCurves(ByVal offsetDist As Double) As DBObjectCollection
            Dim p As New Polyline With {.Elevation = Elevation}
            Dim n As Integer = m_Vertices.Count
            For i As Integer = 0 To n - 1
                Dim a As Point2d = If(i > 0, Shift(i - 1, offsetDist, 0), Nothing)
                Dim b As Point2d = If(i < n - 1, Shift(i, offsetDist, 0), Nothing)
                If i = 0 Then
                    p.m_Vertices.Add(b)
                ElseIf i = n - 1 Then
                    p.m_Vertices.Add(Shift(i - 1, offsetDist, 1))
                Else
                    Dim t, u As Double
                    If Geo.LineCross(a, Shift(i - 1, offsetDist, 1), b, Shift(i, offsetDist, 1), t, u) Then
                        p.m_Vertices.Add(Geo.Lerp(a, Shift(i - 1, offsetDist, 1), t))
                    Else
                        p.m_Vertices.Add(b)
                    End If
                End If
            Next
            Return New DBObjectCollection From {p}
        End Function

        ''' <summary>The start (end = 0) or end (end = 1) of segment i, moved to the right by d.</summary>
        Private Function Shift(ByVal i As Integer, ByVal d As Double, ByVal [end] As Integer) As Point2d
            Dim r As Point2d = Geo.RightNormal(m_Vertices(i), m_Vertices(i + 1))
            Dim v As Point2d = m_Vertices(i + [end])
            Return New Point2d(v.X + d * r.X, v.Y + d * r.Y)
        End Function

        ''' <summary>Adds the points where the two polylines cross, within both.</summary>
        Public Sub IntersectWith(ByVal entityPointer As Entity, ByVal intersectType As Intersect, ByVal points As Point3dCollection, ByVal thisGraphicSystemMarker As Long, ByVal otherGraphicSystemMarker As Long)
            ' intersectType and both markers are ignored, so only crossings within both polylines
            ' are found, as with OnBothOperands. The cast makes any entity other than a Polyline
            ' throw InvalidCastException, where AutoCAD accepts any entity.
            Dim other As Polyline = CType(entityPointer, Polyline)
            For Each q As Point2d In Geo.ChainCrossings(m_Vertices, other.m_Vertices)
                points.Add(New Point3d(q.X, q.Y, Elevation))
            Next
        End Sub

        Public Function GetClosestPointTo(ByVal givenPoint As Point3d, ByVal extend As Boolean) As Point3d
            Dim g As New Point2d(givenPoint.X, givenPoint.Y)
            ' extend is ignored, so the result always lies on the polyline itself. With extend
            ' true, AutoCAD may return a point on the extension of the end segments.
            Dim best As Point2d = m_Vertices(0)
            For i As Integer = 0 To m_Vertices.Count - 2
                Dim c As Point2d = Geo.Lerp(m_Vertices(i), m_Vertices(i + 1), Geo.ClosestParam(m_Vertices(i), m_Vertices(i + 1), g))
                If c.GetDistanceTo(g) < best.GetDistanceTo(g) Then best = c
            Next
            Return New Point3d(best.X, best.Y, Elevation)
        End Function

        Friend Overrides Sub WriteTo(ByVal e As XElement)
            e.SetAttributeValue("elevation", Geo.Num(Elevation))
            e.SetAttributeValue("vertices", String.Join(" ", m_Vertices.Select(Function(v) Geo.Num(v.X) & "," & Geo.Num(v.Y))))
        End Sub
        Friend Overrides Sub ReadFrom(ByVal e As XElement)
            Elevation = Geo.AttrNum(e, "elevation")
            For Each s As String In Geo.Attr(e, "vertices", "").Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                Dim p As Point3d = Geo.ParsePoint(s)
                m_Vertices.Add(New Point2d(p.X, p.Y))
            Next
        End Sub
    End Class

End Namespace
