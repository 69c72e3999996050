' Stand-in for the Civil 3D host (Autodesk.AECC.Interop.*): sites, alignments (chains of straight
' tangents, or arcs added with AddFixedCurve6), profiles with PVIs, Civil 3D points and point groups,
' pipes and structures, and the application and document objects. Each object is also a drawing
' object, so it has a handle (a hexadecimal string, as COM objects give it) and is saved in the
' drawing file. Alignments with spirals, and curves given as input, are not modelled.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AECC.Interop.Land

    ''' <summary>The stand-in's base for Civil 3D objects: a named drawing object.</summary>
    Public MustInherit Class AeccObject
        Inherits Entity
        Public Property Name As String = ""
        Public Shadows ReadOnly Property Handle As String
            Get
                Return m_Handle.ToString("X")
            End Get
        End Property
        Friend Overrides Sub WriteTo(ByVal e As XElement)
            e.SetAttributeValue("name", Name)
        End Sub
        Friend Overrides Sub ReadFrom(ByVal e As XElement)
            Name = Geo.Attr(e, "name", "")
        End Sub
    End Class

    ''' <summary>A read-only list of Civil 3D objects, by index or by name.</summary>
    Public Class AeccCollection(Of T As AeccObject)
        Implements IEnumerable(Of T)
        Friend ReadOnly m_Items As Func(Of List(Of T))
        Friend Sub New(ByVal items As Func(Of List(Of T)))
            m_Items = items
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return m_Items().Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Object) As T
            Get
                If TypeOf index Is String Then
                    Dim found As T = m_Items().Find(Function(o) String.Equals(o.Name, CStr(index), StringComparison.OrdinalIgnoreCase))
                    If found Is Nothing Then Throw New ArgumentException("No item named " & CStr(index))
                    Return found
                End If
                Return m_Items()(CInt(index))
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return m_Items().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class AeccSite
        Inherits AeccObject
        Public ReadOnly Property Alignments As AeccAlignments
            Get
                Return New AeccAlignments(Me)
            End Get
        End Property
    End Class

    Public Class AeccAlignments
        Inherits AeccCollection(Of AeccAlignment)
        Private ReadOnly m_Site As AeccSite
        Friend Sub New(ByVal site As AeccSite)
            MyBase.New(Function() site.Children(Of AeccAlignment)())
            m_Site = site
        End Sub
        ''' <summary>
        ''' The layer, style and label style set are ignored here, so the new alignment gets none of
        ''' them, unlike the host, which applies them to the alignment it creates.
        ''' </summary>
        Public Function Add(ByVal name As String, ByVal layer As String, ByVal style As Object, ByVal labelStyleSet As Object) As AeccAlignment
            Dim a As New AeccAlignment With {.Name = name}
            m_Site.m_Db.AddObject(a, m_Site.m_Handle)
            Return a
        End Function
    End Class

    Public Enum AeccAlignmentEntityType
        aeccTangent = 1
        aeccArc = 2
        aeccSpiral = 3
    End Enum

    ''' <summary>One piece of an alignment's geometry.</summary>
    Public MustInherit Class AeccAlignmentEntity
        Friend StartPoint, EndPoint As Point2d
        Public MustOverride ReadOnly Property Type As AeccAlignmentEntityType
        Public MustOverride ReadOnly Property Length As Double
        ''' <summary>Points along the piece, for plan drawing and crossings.</summary>
        Friend MustOverride Function Chain() As List(Of Point2d)
        ''' <summary>Distance along the piece of the point nearest p, and p's offset (right positive).</summary>
        Friend MustOverride Sub Project(ByVal p As Point2d, ByRef along As Double, ByRef offset As Double, ByRef distance As Double)
    End Class

    Public Class AeccAlignmentTangent
        Inherits AeccAlignmentEntity
        Public Overrides ReadOnly Property Type As AeccAlignmentEntityType
            Get
                Return AeccAlignmentEntityType.aeccTangent
            End Get
        End Property
        Public Overrides ReadOnly Property Length As Double
            Get
                Return StartPoint.GetDistanceTo(EndPoint)
            End Get
        End Property
        Friend Overrides Function Chain() As List(Of Point2d)
            Return New List(Of Point2d) From {StartPoint, EndPoint}
        End Function
        Friend Overrides Sub Project(ByVal p As Point2d, ByRef along As Double, ByRef offset As Double, ByRef distance As Double)
            Dim t As Double = Geo.ClosestParam(StartPoint, EndPoint, p)
            Dim c As Point2d = Geo.Lerp(StartPoint, EndPoint, t)
            Dim r As Point2d = Geo.RightNormal(StartPoint, EndPoint)
            along = t * Length
            offset = (p.X - c.X) * r.X + (p.Y - c.Y) * r.Y
            distance = c.GetDistanceTo(p)
        End Sub
    End Class

    Public Class AeccAlignmentArc
        Inherits AeccAlignmentEntity
        Public Property Radius As Double
        Friend Clockwise As Boolean
        Friend Center As Point2d

        ''' <summary>The arc of less than half a circle from start to end, turning the given way.</summary>
        Friend Sub New(ByVal startPoint As Point2d, ByVal endPoint As Point2d, ByVal radius As Double, ByVal clockwise As Boolean)
            Me.StartPoint = startPoint : Me.EndPoint = endPoint : Me.Radius = radius : Me.Clockwise = clockwise
            Dim half As Double = startPoint.GetDistanceTo(endPoint) / 2
            If half = 0 OrElse half > radius Then Throw New ArgumentException("The radius is too small for the chord.")
            Dim m As Point2d = Geo.Lerp(startPoint, endPoint, 0.5)
            Dim r As Point2d = Geo.RightNormal(startPoint, endPoint)
            Dim h As Double = Math.Sqrt(radius * radius - half * half) * If(clockwise, 1, -1)
            Center = New Point2d(m.X + h * r.X, m.Y + h * r.Y)
        End Sub
        Public Overrides ReadOnly Property Type As AeccAlignmentEntityType
            Get
                Return AeccAlignmentEntityType.aeccArc
            End Get
        End Property
        Private ReadOnly Property Sweep As Double
            Get
                Return 2 * Math.Asin(Math.Min(1, StartPoint.GetDistanceTo(EndPoint) / (2 * Radius)))
            End Get
        End Property
        Public Overrides ReadOnly Property Length As Double
            Get
                Return Radius * Sweep
            End Get
        End Property
        Private Function PointAt(ByVal angleFromStart As Double) As Point2d
            Dim a0 As Double = Math.Atan2(StartPoint.Y - Center.Y, StartPoint.X - Center.X)
            Dim a As Double = a0 + If(Clockwise, -angleFromStart, angleFromStart)
            Return New Point2d(Center.X + Radius * Math.Cos(a), Center.Y + Radius * Math.Sin(a))
        End Function
        Friend Overrides Function Chain() As List(Of Point2d)
            Return Enumerable.Range(0, 33).Select(Function(i) PointAt(Sweep * i / 32)).ToList()
        End Function
        Friend Overrides Sub Project(ByVal p As Point2d, ByRef along As Double, ByRef offset As Double, ByRef distance As Double)
            Dim a0 As Double = Math.Atan2(StartPoint.Y - Center.Y, StartPoint.X - Center.X)
            Dim a As Double = Math.Atan2(p.Y - Center.Y, p.X - Center.X) - a0
            If Clockwise Then a = -a
            While a < -Math.PI : a += 2 * Math.PI : End While
            While a > Math.PI : a -= 2 * Math.PI : End While
            a = Math.Max(0, Math.Min(Sweep, a))
            Dim c As Point2d = PointAt(a)
            Dim fromCenter As Double = p.GetDistanceTo(Center)
            along = a * Radius
            ' A clockwise arc has its centre on the right.
            offset = If(Clockwise, Radius - fromCenter, fromCenter - Radius)
            distance = c.GetDistanceTo(p)
        End Sub
    End Class

    Public Class AeccAlignmentEntities
        Implements IEnumerable(Of AeccAlignmentEntity)
        Friend ReadOnly m_List As New List(Of AeccAlignmentEntity)
        Public ReadOnly Property Count As Integer
            Get
                Return m_List.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As AeccAlignmentEntity
            Get
                Return m_List(index)
            End Get
        End Property
        Public Sub RemoveAll()
            m_List.Clear()
        End Sub
        ''' <summary>An arc from the first point to the second, both x,y[,z] arrays.</summary>
        Public Function AddFixedCurve6(ByVal startPoint As Object, ByVal endPoint As Object, ByVal radius As Double, ByVal isClockwise As Boolean) As AeccAlignmentArc
            Dim arc As New AeccAlignmentArc(New Point2d(startPoint(0), startPoint(1)), New Point2d(endPoint(0), endPoint(1)), radius, isClockwise)
            m_List.Add(arc)
            Return arc
        End Function
        Public Function GetEnumerator() As IEnumerator(Of AeccAlignmentEntity) Implements IEnumerable(Of AeccAlignmentEntity).GetEnumerator
            Return m_List.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class AeccAlignment
        Inherits AeccObject
        Public ReadOnly Property Entities As New AeccAlignmentEntities
        Public Property StartingStation As Double

        Public ReadOnly Property Parent As AeccSite
            Get
                Return CType(Resolve(m_Owner), AeccSite)
            End Get
        End Property
        Public ReadOnly Property Profiles As AeccProfiles
            Get
                Return New AeccProfiles(Me)
            End Get
        End Property
        Public ReadOnly Property Length As Double
            Get
                Return Entities.Sum(Function(x) x.Length)
            End Get
        End Property
        Public ReadOnly Property EndingStation As Double
            Get
                Return StartingStation + Length
            End Get
        End Property
        ''' <summary>
        ''' Empty in this stub, so nothing is refreshed; in the host, Update brings the object's
        ''' display up to date with its current geometry.
        ''' </summary>
        Public Sub Update()
        End Sub

        Friend Function Chain() As List(Of Point2d)
            Dim pts As New List(Of Point2d)
            For Each x As AeccAlignmentEntity In Entities
                Dim c As List(Of Point2d) = x.Chain()
                pts.AddRange(If(pts.Count = 0, c, c.Skip(1)))
            Next
            Return pts
        End Function

        ''' <summary>Station and offset (right of the direction of travel positive) of the point.</summary>
        Public Sub StationOffsetEx(ByVal easting As Double, ByVal northing As Double, ByVal tolerance As Double, ByRef station As Double, ByRef offset As Double)
            Dim p As New Point2d(easting, northing)
            Dim best As Double = Double.MaxValue, before As Double = 0
            For Each x As AeccAlignmentEntity In Entities
                Dim along, off, dist As Double
                x.Project(p, along, off, dist)
                If dist < best - 0.000000001 Then
                    best = dist
                    station = StartingStation + before + along
                    offset = off
                End If
                before += x.Length
            Next
            If best = Double.MaxValue Then Throw New COMException("The alignment has no entities.")
        End Sub

        ''' <summary>The crossing points with another alignment, as x,y,z triples.</summary>
        Public Function IntersectWith(ByVal intersectObject As Object, ByVal option1 As AutoCAD.Interop.Common.AcExtendOption) As Object
            ' option1 is ignored here and every crossing gets a z of 0; in AutoCAD the extend
            ' option chooses whether either object is extended when crossings are sought.
            Dim other As AeccAlignment = intersectObject
            Return Geo.ChainCrossings(Chain(), other.Chain()).SelectMany(Function(q) New Double() {q.X, q.Y, 0}).ToArray()
        End Function

        ''' <summary>Adds a polyline along the alignment to model space and returns it.</summary>
        Public Function GetLWPolyline() As AutoCAD.Interop.Common.AcadLWPolyline
            Dim pl As New AutoCAD.Interop.Common.AcadLWPolyline
            pl.m_Vertices.AddRange(Chain())
            Dim bt As BlockTable = m_Db.Find(m_Db.BlockTableId.m_Handle)
            m_Db.AddObject(pl, bt(BlockTableRecord.ModelSpace).m_Handle)
            Return pl
        End Function

        Friend Overrides Sub WriteTo(ByVal e As XElement)
            MyBase.WriteTo(e)
            e.SetAttributeValue("startingStation", Geo.Num(StartingStation))
            For Each x As AeccAlignmentEntity In Entities
                Dim t As New XElement(If(TypeOf x Is AeccAlignmentArc, "Arc", "Tangent"),
                    New XAttribute("start", Geo.Num(x.StartPoint.X) & "," & Geo.Num(x.StartPoint.Y)),
                    New XAttribute("end", Geo.Num(x.EndPoint.X) & "," & Geo.Num(x.EndPoint.Y)))
                If TypeOf x Is AeccAlignmentArc Then
                    t.SetAttributeValue("radius", Geo.Num(CType(x, AeccAlignmentArc).Radius))
                    t.SetAttributeValue("clockwise", CType(x, AeccAlignmentArc).Clockwise)
                End If
                e.Add(t)
            Next
        End Sub
        Friend Overrides Sub ReadFrom(ByVal e As XElement)
            MyBase.ReadFrom(e)
            StartingStation = Geo.AttrNum(e, "startingStation")
            For Each t As XElement In e.Elements()
                Dim s As Point3d = Geo.ParsePoint(t.Attribute("start").Value), f As Point3d = Geo.ParsePoint(t.Attribute("end").Value)
                If t.Name = "Arc" Then
                    Entities.AddFixedCurve6(s.ToArray(), f.ToArray(), Geo.AttrNum(t, "radius"), CBool(t.Attribute("clockwise").Value))
                Else
                    Entities.m_List.Add(New AeccAlignmentTangent With {.StartPoint = New Point2d(s.X, s.Y), .EndPoint = New Point2d(f.X, f.Y)})
                End If
            Next
        End Sub
    End Class

    Public Enum AeccProfileType
        aeccExistingGround = 1
        aeccFinishedGrade = 2
    End Enum

    Public Enum AeccProfilePVICurveType
        aeccPVITangent = 1
        aeccPVICurveSymmetricParabola = 2
    End Enum

    Public Class AeccProfiles
        Inherits AeccCollection(Of AeccProfile)
        Private ReadOnly m_Alignment As AeccAlignment
        Friend Sub New(ByVal alignment As AeccAlignment)
            MyBase.New(Function() alignment.Children(Of AeccProfile)())
            m_Alignment = alignment
        End Sub
        ''' <summary>
        ''' Only the name is used; the type, style, station range and layer are dropped here,
        ''' whereas the host applies them to the profile it creates.
        ''' </summary>
        Public Function Add(ByVal name As String, ByVal type As AeccProfileType, ByVal style As Object, ByVal startStation As Double, ByVal endStation As Double, ByVal layer As String) As AeccProfile
            Dim p As New AeccProfile With {.Name = name}
            m_Alignment.m_Db.AddObject(p, m_Alignment.m_Handle)
            Return p
        End Function
    End Class

    ''' <summary>A profile of straight grades between its PVIs.</summary>
    Public Class AeccProfile
        Inherits AeccObject
        Friend ReadOnly m_PVIs As New List(Of AeccProfilePVI)

        Public ReadOnly Property PVIs As AeccProfilePVIs
            Get
                Return New AeccProfilePVIs(Me)
            End Get
        End Property

        Friend Function Sorted() As List(Of AeccProfilePVI)
            Return m_PVIs.OrderBy(Function(p) p.Station).ToList()
        End Function

        ''' <summary>
        ''' Elevations come from straight grades between PVIs only; in the host, a PVI that carries
        ''' a parabolic vertical curve gives the curve's elevation near that PVI.
        ''' </summary>
        Public Function ElevationAt(ByVal station As Double) As Double
            Dim s As List(Of AeccProfilePVI) = Sorted()
            If s.Count = 0 OrElse station < s(0).Station - 0.000001 OrElse station > s(s.Count - 1).Station + 0.000001 Then
                Throw New COMException("Station is outside the profile.")
            End If
            For i As Integer = 1 To s.Count - 1
                If station <= s(i).Station Then Return s(i - 1).Elevation + s(i).GradeIn * (station - s(i - 1).Station)
            Next
            Return s(s.Count - 1).Elevation
        End Function

        Friend Overrides Sub WriteTo(ByVal e As XElement)
            MyBase.WriteTo(e)
            For Each p As AeccProfilePVI In Sorted()
                e.Add(New XElement("PVI", New XAttribute("station", Geo.Num(p.Station)), New XAttribute("elevation", Geo.Num(p.Elevation))))
            Next
        End Sub
        Friend Overrides Sub ReadFrom(ByVal e As XElement)
            MyBase.ReadFrom(e)
            For Each x As XElement In e.Elements("PVI")
                m_PVIs.Add(New AeccProfilePVI(Me) With {.Station = Geo.AttrNum(x, "station"), .Elevation = Geo.AttrNum(x, "elevation")})
            Next
        End Sub
    End Class

    ''' <summary>The profile's PVIs in station order.</summary>
    Public Class AeccProfilePVIs
        Implements IEnumerable(Of AeccProfilePVI)
        Private ReadOnly m_Profile As AeccProfile
        Friend Sub New(ByVal profile As AeccProfile)
            m_Profile = profile
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return m_Profile.m_PVIs.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As AeccProfilePVI
            Get
                Return m_Profile.Sorted()(index)
            End Get
        End Property
        ''' <summary>
        ''' curveType is ignored, so every PVI is a plain tangent vertex here, while the host puts a
        ''' symmetric parabola at the PVI when that type is asked for.
        ''' </summary>
        Public Function Add(ByVal station As Double, ByVal elevation As Double, ByVal curveType As AeccProfilePVICurveType) As AeccProfilePVI
            Dim p As New AeccProfilePVI(m_Profile) With {.Station = station, .Elevation = elevation}
            m_Profile.m_PVIs.Add(p)
            Return p
        End Function
        Public Sub Remove(ByVal pvi As AeccProfilePVI)
            m_Profile.m_PVIs.Remove(pvi)
        End Sub
        Public Function GetEnumerator() As IEnumerator(Of AeccProfilePVI) Implements IEnumerable(Of AeccProfilePVI).GetEnumerator
            Return m_Profile.Sorted().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class AeccProfilePVI
        Private ReadOnly m_Profile As AeccProfile
        Public Property Station As Double
        Public Property Elevation As Double
        Friend Sub New(ByVal profile As AeccProfile)
            m_Profile = profile
        End Sub
        ''' <summary>The grade from the PVI before this one; 0 for the first.</summary>
        Public ReadOnly Property GradeIn As Double
            Get
                Dim s As List(Of AeccProfilePVI) = m_Profile.Sorted()
                Dim i As Integer = s.IndexOf(Me)
                If i <= 0 Then Return 0
                Return (Elevation - s(i - 1).Elevation) / (Station - s(i - 1).Station)
            End Get
        End Property
    End Class

    Public Class AeccPoint
        Inherits AeccObject
        Public Property Number As Integer
        Public Property Easting As Double
        Public Property Northing As Double
        Public Property Elevation As Double
        Public Property LabelStyle As Object = ""
        Friend Overrides Sub WriteTo(ByVal e As XElement)
            e.SetAttributeValue("number", Number)
            e.SetAttributeValue("position", Geo.FormatPoint(New Point3d(Easting, Northing, Elevation)))
            e.SetAttributeValue("labelStyle", CStr(LabelStyle))
        End Sub
        Friend Overrides Sub ReadFrom(ByVal e As XElement)
            Number = CInt(Geo.AttrNum(e, "number"))
            Dim p As Point3d = Geo.ParsePoint(e.Attribute("position").Value)
            Easting = p.X : Northing = p.Y : Elevation = p.Z
            LabelStyle = Geo.Attr(e, "labelStyle", "")
        End Sub
    End Class

    Public Class AeccPoints
        Inherits AeccCollection(Of AeccPoint)
        Private ReadOnly m_Db As Database
        Friend Sub New(ByVal db As Database)
            MyBase.New(Function() db.AllOf(Of AeccPoint)())
            m_Db = db
        End Sub
        ''' <summary>A new point at x,y,z with the next free number.</summary>
        Public Function Add(ByVal location As Object) As AeccPoint
            Dim n As Integer = 1 + m_Items().Select(Function(p) p.Number).DefaultIfEmpty(0).Max()
            Dim pt As New AeccPoint With {.Number = n, .Easting = location(0), .Northing = location(1), .Elevation = location(2)}
            m_Db.AddObject(pt, 0)
            Return pt
        End Function
    End Class

    Public Class AeccPointGroupQuery
        Public Property IncludeNumbers As String = ""
    End Class

    Public Class AeccPointGroup
        Inherits AeccObject
        Public ReadOnly Property QueryBuilder As New AeccPointGroupQuery
        Friend Overrides Sub WriteTo(ByVal e As XElement)
            MyBase.WriteTo(e)
            e.SetAttributeValue("includeNumbers", QueryBuilder.IncludeNumbers)
        End Sub
        Friend Overrides Sub ReadFrom(ByVal e As XElement)
            MyBase.ReadFrom(e)
            QueryBuilder.IncludeNumbers = Geo.Attr(e, "includeNumbers", "")
        End Sub
    End Class

    ''' <summary>
    ''' The surface, parcel and profile view carry only a name and handle in this stub; the host's
    ''' objects of these kinds have their own properties and methods, none of which exist here.
    ''' </summary>
    Public Class AeccSurface
        Inherits AeccObject
    End Class

    Public Class AeccParcel
        Inherits AeccObject
    End Class

    Public Class AeccProfileView
        Inherits AeccObject
    End Class

End Namespace

Namespace Autodesk.AECC.Interop.UiLand

    Public Interface IAeccApplication
        Sub Init(ByVal application As Object)
        ReadOnly Property ActiveDocument As AeccDocument
    End Interface

    <ProgId("AeccXUiLand.AeccApplication.4.0")>
    Public Class AeccApplication
        Implements IAeccApplication
        Private m_AcadApp As Object
        Public Sub Init(ByVal application As Object) Implements IAeccApplication.Init
            m_AcadApp = application
        End Sub
        ''' <summary>The Civil 3D view of the host's active drawing.</summary>
        Public ReadOnly Property ActiveDocument As AeccDocument Implements IAeccApplication.ActiveDocument
            Get
                Return New AeccDocument(AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database)
            End Get
        End Property
        Public Function GetInterfaceObject(ByVal progId As String) As Object
            Return AutoCAD.Interop.AcadApplication.CreateByProgId(progId)
        End Function
    End Class

    Public Class AeccDocument
        Private ReadOnly m_Db As Database
        Friend Sub New(ByVal db As Database)
            m_Db = db
        End Sub
        Public ReadOnly Property Sites As New Land.AeccCollection(Of Land.AeccSite)(Function() m_Db.AllOf(Of Land.AeccSite)())
        Public ReadOnly Property Points As Land.AeccPoints
            Get
                Return New Land.AeccPoints(m_Db)
            End Get
        End Property
        Public ReadOnly Property PointGroups As New Land.AeccCollection(Of Land.AeccPointGroup)(Function() m_Db.AllOf(Of Land.AeccPointGroup)())
        ''' <summary>The object with that legacy id (here its handle), as a COM object.</summary>
        Public Function ObjectIdToObject(ByVal objectId As Long) As Object
            Return m_Db.Find(objectId)
        End Function
    End Class

End Namespace

Namespace Autodesk.AECC.Interop.UiRoadway

    ''' <summary>
    ''' Has no members in this stub, unlike the host's roadway application, which has the Init and
    ''' ActiveDocument of the Civil 3D application.
    ''' </summary>
    <ProgId("AeccXUiRoadway.AeccRoadwayApplication.4.0")>
    Public Class AeccRoadwayApplication
    End Class

End Namespace

Namespace Autodesk.AECC.Interop.UiPipe

    ''' <summary>
    ''' Has no members in this stub, unlike the host's pipe application, which has the Init and
    ''' ActiveDocument of the Civil 3D application.
    ''' </summary>
    <ProgId("AeccXUiPipe.AeccPipeApplication.4.0")>
    Public Class AeccPipeApplication
    End Class

End Namespace

Namespace Autodesk.AECC.Interop.Pipe

    Public Enum AeccPipeFlowDirection
        aeccPipeFlowBidirectional = 0
        aeccPipeFlowUpstreamToDownstream = 1
        aeccPipeFlowDownstreamToUpstream = 2
        aeccPipeFlowBySlope = 3
    End Enum

    Public Class AeccPartDataField
        Public Property Name As String
        Public Property Tag As Object
        Public Property Units As String
    End Class

    Public Class AeccPartDataRecord
        Friend ReadOnly m_Fields As New List(Of AeccPartDataField)
        ''' <summary>The field of that name, or Nothing.</summary>
        Public Function Find(ByVal name As String) As AeccPartDataField
            Return m_Fields.Find(Function(f) f.Name = name)
        End Function
    End Class

    ''' <summary>A pipe end: its Z can be set and stays set on the pipe.</summary>
    Public Class AeccPipePoint
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double
    End Class

    Public Class AeccPipeNetwork
        Inherits Land.AeccObject
    End Class

    Public Class AeccPipe
        Inherits Land.AeccObject
        Public ReadOnly Property PartDataRecord As New AeccPartDataRecord
        Public ReadOnly Property StartPoint As New AeccPipePoint
        Public ReadOnly Property EndPoint As New AeccPipePoint
        Public Property FlowDirection As AeccPipeFlowDirection
        Friend m_StartStructure, m_EndStructure As Long
        Public ReadOnly Property StartStructure As AeccStructure
            Get
                Return CType(Resolve(m_StartStructure), AeccStructure)
            End Get
        End Property
        Public ReadOnly Property EndStructure As AeccStructure
            Get
                Return CType(Resolve(m_EndStructure), AeccStructure)
            End Get
        End Property
        Public ReadOnly Property Length2D As Double
            Get
                Return Math.Sqrt((EndPoint.X - StartPoint.X) ^ 2 + (EndPoint.Y - StartPoint.Y) ^ 2)
            End Get
        End Property
        Friend Overrides Sub WriteTo(ByVal e As XElement)
            MyBase.WriteTo(e)
            e.SetAttributeValue("start", Geo.FormatPoint(New Point3d(StartPoint.X, StartPoint.Y, StartPoint.Z)))
            e.SetAttributeValue("end", Geo.FormatPoint(New Point3d(EndPoint.X, EndPoint.Y, EndPoint.Z)))
            e.SetAttributeValue("flow", FlowDirection.ToString())
            e.SetAttributeValue("startStructure", m_StartStructure.ToString("X"))
            e.SetAttributeValue("endStructure", m_EndStructure.ToString("X"))
            For Each f As AeccPartDataField In PartDataRecord.m_Fields
                e.Add(New XElement("Field", New XAttribute("name", f.Name), New XAttribute("tag", CStr(f.Tag)), New XAttribute("units", f.Units)))
            Next
        End Sub
        Friend Overrides Sub ReadFrom(ByVal e As XElement)
            MyBase.ReadFrom(e)
            Dim s As Point3d = Geo.ParsePoint(e.Attribute("start").Value), f As Point3d = Geo.ParsePoint(e.Attribute("end").Value)
            StartPoint.X = s.X : StartPoint.Y = s.Y : StartPoint.Z = s.Z
            EndPoint.X = f.X : EndPoint.Y = f.Y : EndPoint.Z = f.Z
            FlowDirection = CType([Enum].Parse(GetType(AeccPipeFlowDirection), Geo.Attr(e, "flow", "aeccPipeFlowUpstreamToDownstream")), AeccPipeFlowDirection)
            m_StartStructure = Long.Parse(Geo.Attr(e, "startStructure", "0"), NumberStyles.HexNumber)
            m_EndStructure = Long.Parse(Geo.Attr(e, "endStructure", "0"), NumberStyles.HexNumber)
            For Each x As XElement In e.Elements("Field")
                PartDataRecord.m_Fields.Add(New AeccPartDataField With {.Name = x.Attribute("name").Value, .Tag = x.Attribute("tag").Value, .Units = Geo.Attr(x, "units", "")})
            Next
        End Sub
    End Class

    Public Class AeccStructure
        Inherits Land.AeccObject
        ''' <summary>The pipes that start or end at this structure, in handle order.</summary>
        Private Function Connected() As List(Of AeccPipe)
            Return m_Db.AllOf(Of AeccPipe)().Where(Function(p) p.m_StartStructure = m_Handle OrElse p.m_EndStructure = m_Handle).ToList()
        End Function
        Public ReadOnly Property ConnectedPipesCount As Integer
            Get
                Return Connected().Count
            End Get
        End Property
        Public ReadOnly Property ConnectedPipe(ByVal index As Integer) As AeccPipe
            Get
                Return Connected()(index)
            End Get
        End Property
    End Class

End Namespace
