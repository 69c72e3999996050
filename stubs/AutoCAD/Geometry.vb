' Stand-in for the AutoCAD host (Autodesk.AutoCAD.Geometry): points, vectors, planes and the plain
' plan-geometry helpers that the stand-in's polylines and alignments compute with.
Imports System.Globalization

Namespace Autodesk.AutoCAD.Geometry

    Public Structure Point3d
        Public ReadOnly X, Y, Z As Double
        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
        Public Function ToArray() As Double()
            Return New Double() {X, Y, Z}
        End Function
        ''' <summary>Projects the point onto the plane; the plane's normal is taken as its Z axis.</summary>
        Public Function Convert2d(ByVal plane As Plane) As Point2d
            ' Plane.Normal is never read, so the result matches AutoCAD's projection only for a
            ' plane whose normal is the Z axis. AutoCAD projects into the plane's own axes for any
            ' normal.
            Return New Point2d(X - plane.Origin.X, Y - plane.Origin.Y)
        End Function
    End Structure

    Public Structure Point2d
        Public ReadOnly X, Y As Double
        Public Sub New(ByVal x As Double, ByVal y As Double)
            Me.X = x : Me.Y = y
        End Sub
        Public Function GetDistanceTo(ByVal p As Point2d) As Double
            Return Math.Sqrt((p.X - X) ^ 2 + (p.Y - Y) ^ 2)
        End Function
    End Structure

    Public Structure Vector3d
        Public ReadOnly X, Y, Z As Double
        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
    End Structure

    Public Class Plane
        Public ReadOnly Origin As Point3d
        Public ReadOnly Normal As Vector3d
        Public Sub New(ByVal origin As Point3d, ByVal normal As Vector3d)
            Me.Origin = origin : Me.Normal = normal
        End Sub
    End Class

    Public Structure Matrix3d
        Public Shared ReadOnly Property Identity As Matrix3d
            Get
                ' This returns a structure that holds no elements, unlike AutoCAD's Identity,
                ' which is the 4x4 identity matrix. This stub's Matrix3d offers nothing to
                ' transform with.
                Return New Matrix3d
            End Get
        End Property
    End Structure

    Public Class Point3dCollection
        Inherits List(Of Point3d)
    End Class

    ''' <summary>Plan geometry on chains of points (the stand-in's own helper).</summary>
    Friend Module Geo
        Friend Function Sub2(ByVal a As Point2d, ByVal b As Point2d) As Point2d
            Return New Point2d(a.X - b.X, a.Y - b.Y)
        End Function

        ''' <summary>Right-hand unit normal of the direction a->b.</summary>
        Friend Function RightNormal(ByVal a As Point2d, ByVal b As Point2d) As Point2d
            Dim d As Point2d = Sub2(b, a)
            Dim l As Double = Math.Sqrt(d.X * d.X + d.Y * d.Y)
            Return New Point2d(d.Y / l, -d.X / l)
        End Function

        ''' <summary>Where the lines through a1-a2 and b1-b2 cross: parameters along each.</summary>
        Friend Function LineCross(ByVal a1 As Point2d, ByVal a2 As Point2d, ByVal b1 As Point2d, ByVal b2 As Point2d, ByRef t As Double, ByRef u As Double) As Boolean
            Dim r As Point2d = Sub2(a2, a1), s As Point2d = Sub2(b2, b1)
            Dim den As Double = r.X * s.Y - r.Y * s.X
            If Math.Abs(den) < 0.000000000001 Then Return False
            Dim q As Point2d = Sub2(b1, a1)
            t = (q.X * s.Y - q.Y * s.X) / den
            u = (q.X * r.Y - q.Y * r.X) / den
            Return True
        End Function

        Friend Function Lerp(ByVal a As Point2d, ByVal b As Point2d, ByVal t As Double) As Point2d
            Return New Point2d(a.X + (b.X - a.X) * t, a.Y + (b.Y - a.Y) * t)
        End Function

        ''' <summary>Crossings of two chains, each segment against each, within both segments.</summary>
        Friend Function ChainCrossings(ByVal a As IList(Of Point2d), ByVal b As IList(Of Point2d)) As List(Of Point2d)
            Dim result As New List(Of Point2d)
            Const eps As Double = 0.000000001
            For i As Integer = 0 To a.Count - 2
                For j As Integer = 0 To b.Count - 2
                    Dim t, u As Double
                    If LineCross(a(i), a(i + 1), b(j), b(j + 1), t, u) AndAlso t >= -eps AndAlso t <= 1 + eps AndAlso u >= -eps AndAlso u <= 1 + eps Then
                        Dim p As Point2d = Lerp(a(i), a(i + 1), t)
                        If Not result.Exists(Function(q) q.GetDistanceTo(p) < 0.000001) Then result.Add(p)
                    End If
                Next
            Next
            Return result
        End Function

        ''' <summary>Parameter (0..1) of the point on segment a-b closest to p.</summary>
        Friend Function ClosestParam(ByVal a As Point2d, ByVal b As Point2d, ByVal p As Point2d) As Double
            Dim d As Point2d = Sub2(b, a)
            Dim l2 As Double = d.X * d.X + d.Y * d.Y
            If l2 = 0 Then Return 0
            Return Math.Max(0, Math.Min(1, ((p.X - a.X) * d.X + (p.Y - a.Y) * d.Y) / l2))
        End Function

        Friend Function ParsePoint(ByVal s As String) As Point3d
            Dim v() As String = s.Split(","c)
            Dim z As Double = If(v.Length > 2, Double.Parse(v(2), CultureInfo.InvariantCulture), 0)
            Return New Point3d(Double.Parse(v(0), CultureInfo.InvariantCulture), Double.Parse(v(1), CultureInfo.InvariantCulture), z)
        End Function

        Friend Function FormatPoint(ByVal p As Point3d) As String
            Return String.Format(CultureInfo.InvariantCulture, "{0:R},{1:R},{2:R}", p.X, p.Y, p.Z)
        End Function

        Friend Function Num(ByVal d As Double) As String
            Return d.ToString("R", CultureInfo.InvariantCulture)
        End Function

        Friend Function Attr(ByVal e As XElement, ByVal name As String, Optional ByVal def As String = Nothing) As String
            Dim a As XAttribute = e.Attribute(name)
            Return If(a Is Nothing, def, a.Value)
        End Function

        Friend Function AttrNum(ByVal e As XElement, ByVal name As String, Optional ByVal def As Double = 0) As Double
            Dim a As XAttribute = e.Attribute(name)
            Return If(a Is Nothing, def, Double.Parse(a.Value, CultureInfo.InvariantCulture))
        End Function
    End Module

End Namespace
