Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AECC.Interop.Land
Imports Fenritia.Civil3D

''' <summary>
''' These tests cover the curb return geometry and elevations, failure handling, the Xrecord storage
''' and the building of the alignment and profile.
''' </summary>
Public Class CurbReturnTests

    ''' <summary>
    ''' The roadway's profile is the first one on its alignment.
    ''' </summary>
    Private Shared Function Road(ByVal site As String, ByVal name As String) As CurbReturn.IntersectionRoadway
        Dim a As AeccAlignment = Utilities.GetAeccApplication().ActiveDocument.Sites.Item(site).Alignments.Item(name)
        Return New CurbReturn.IntersectionRoadway With {.Alignment = a, .Profile = a.Profiles.Item(0)}
    End Function

    ' Widths 12 (Main) and 10 (Oak), radius 25: kerb lines y = 212 or 188 and x = 210 or 190,
    ' centre (cx,cy) 25 further out, PC (cx,kerbY) at Main station cx, PT (kerbX,cy) at Oak station cy.
    ' Clockwise from the turn from PC round to PT: NE and SW turn clockwise, NW and SE do not.
    <Theory>
    <InlineData(1, 212, 210, 235, 237, True)>
    <InlineData(2, 212, 190, 165, 237, False)>
    <InlineData(3, 188, 190, 165, 163, True)>
    <InlineData(4, 188, 210, 235, 163, False)>
    Public Sub ComputeGivesFilletOfEachCorner(ByVal loc As Integer, ByVal kerbY As Double, ByVal kerbX As Double, ByVal cx As Double, ByVal cy As Double, ByVal cw As Boolean)
        OpenDrawing(CrossingRoadways)
        ' The primary slope keeps its default; the secondary slope is set to −0.03.
        Dim p As New CurbReturn.CurbReturnParameters With {.Location = loc, .Radius = 25, .PrimaryWidth = 12, .SecondaryWidth = 10, .SecondaryElevationParameter = -0.03}
        Dim cr As New CurbReturn
        Assert.True(cr.Compute(Road("Downtown", "Main Street"), Road("Downtown", "Oak Avenue"), p))
        Dim c As CurbReturn.CurveParameters = cr.CurveData
        Assert.Equal(cx, c.PC(0), 6) : Assert.Equal(kerbY, c.PC(1), 6)
        Assert.Equal(kerbX, c.PT(0), 6) : Assert.Equal(cy, c.PT(1), 6)
        Assert.Equal(25, c.Radius)
        Assert.Equal(cw, c.Clockwise)
        Assert.Equal(cx, c.PCStation, 6) : Assert.Equal(cy, c.PTStation, 6)
        ' The two centrelines cross at station 200 on each alignment.
        Assert.Equal(200, c.PrimaryStation, 6) : Assert.Equal(200, c.SecondaryStation, 6)
        ' For corner 1 the start is 100 + 4.70 − 0.24 = 104.46 and the end is 106 − 2.37 − 0.30 =
        ' 103.33, which shows the primary side's default is a −0.02 slope.
        Assert.Equal(100 + 0.02 * cx - 0.02 * 12, c.StartElevation, 6)
        Assert.Equal(106 - 0.01 * cy - 0.03 * 10, c.EndElevation, 6)
    End Sub

    <Fact>
    Public Sub ByElevationTakesTheParameter()
        OpenDrawing(CrossingRoadways)
        Dim p As New CurbReturn.CurbReturnParameters With {
            .PrimaryElevationMethod = CurbReturn.ElevationMethodEnum.ByElevation, .PrimaryElevationParameter = 101.5,
            .SecondaryElevationMethod = CurbReturn.ElevationMethodEnum.ByElevation, .SecondaryElevationParameter = 102.25}
        Dim cr As New CurbReturn
        Assert.True(cr.Compute(Road("Downtown", "Main Street"), Road("Downtown", "Oak Avenue"), p))
        ' With ByElevation both ends take the parameters as given, with no profile, width or slope
        ' involved.
        Assert.Equal(101.5, cr.CurveData.StartElevation)
        Assert.Equal(102.25, cr.CurveData.EndElevation)
    End Sub

    <Fact>
    Public Sub FailedComputeKeepsLastGoodState()
        ' Elm Street runs along y = 300, parallel to Main Street, so the two roadways never cross.
        OpenDrawing(CrossingRoadways &
            "<AeccAlignment handle='15' owner='10' name='Elm Street'><Tangent start='0,300' end='400,300'/></AeccAlignment>" &
            "<AeccProfile handle='16' owner='15' name='Elm Street FG'><PVI station='0' elevation='100'/><PVI station='400' elevation='104'/></AeccProfile>")
        Dim cr As New CurbReturn
        Dim good As New CurbReturn.CurbReturnParameters
        Assert.True(cr.Compute(Road("Downtown", "Main Street"), Road("Downtown", "Oak Avenue"), good))
        Dim curve As CurbReturn.CurveParameters = cr.CurveData
        Dim other As New CurbReturn.CurbReturnParameters With {.Location = CurbReturn.CurbReturnEnum.MainRightSecondaryRight}
        Assert.False(cr.Compute(Road("Downtown", "Main Street"), Road("Downtown", "Elm Street"), other))
        ' A failed Compute keeps the same Parameters and CurveData objects as the last successful
        ' one.
        Assert.Same(good, cr.Parameters)
        Assert.Same(curve, cr.CurveData)
        ' 163 is the PC x of the default north-west corner.
        Assert.Equal(163, cr.CurveData.PC(0), 6)

        ' An AutoCAD error while the kerb lines are worked out (here the roadway polylines are
        ' looked up in another working drawing) fails the compute too.
        HostApplicationServices.WorkingDatabase = New Database(True, True)
        Try
            Assert.False(cr.Compute(Road("Downtown", "Main Street"), Road("Downtown", "Oak Avenue"), other))
        Finally
            ' The working database is reset even if the assertion fails, so later tests do not
            ' look up their polylines in this empty database.
            HostApplicationServices.WorkingDatabase = Nothing
        End Try
        Assert.Same(curve, cr.CurveData)
    End Sub

    <Fact>
    Public Sub ParametersRoundTripThroughXrecord()
        Dim p As New CurbReturn.CurbReturnParameters With {
            .Location = CurbReturn.CurbReturnEnum.MainRightSecondaryLeft, .Radius = 30.5,
            .PrimaryWidth = 14, .PrimaryElevationMethod = CurbReturn.ElevationMethodEnum.ByElevation, .PrimaryElevationParameter = 101.25,
            .SecondaryWidth = 9, .SecondaryElevationMethod = CurbReturn.ElevationMethodEnum.BySlope, .SecondaryElevationParameter = -0.015}
        ' The new record is built from an Xrecord, and each of the eight fields must come back
        ' unchanged.
        Dim q As New CurbReturn.CurbReturnParameters(p.CreateXrecord())
        Assert.Equal(CurbReturn.CurbReturnEnum.MainRightSecondaryLeft, q.Location)
        Assert.Equal(30.5, q.Radius)
        Assert.Equal(14, q.PrimaryWidth)
        Assert.Equal(CurbReturn.ElevationMethodEnum.ByElevation, q.PrimaryElevationMethod)
        Assert.Equal(101.25, q.PrimaryElevationParameter)
        Assert.Equal(9, q.SecondaryWidth)
        Assert.Equal(CurbReturn.ElevationMethodEnum.BySlope, q.SecondaryElevationMethod)
        Assert.Equal(-0.015, q.SecondaryElevationParameter)

        Dim rb As New ResultBuffer
        ' Keeping only the first seven of the record's eight values must make SetFrom throw.
        For Each v As TypedValue In p.CreateXrecord().Data.AsArray().Take(7)
            rb.Add(v)
        Next
        Assert.ThrowsAny(Of Exception)(Sub() q.SetFrom(New Xrecord With {.Data = rb}))
    End Sub

    <Fact>
    Public Sub GetDictionaryIdCreatesOnlyWhenAsked()
        Dim db As New Database(True, True)
        Dim before As String = IO.Path.GetTempFileName(), after As String = IO.Path.GetTempFileName()
        ' The database is saved before and after a lookup without create; equal files show the
        ' lookup wrote nothing.
        db.SaveAs(before, DwgVersion.AC1021)
        Assert.Equal(ObjectId.Null, CurbReturn.GetDictionaryId(db, False))
        db.SaveAs(after, DwgVersion.AC1021)
        Assert.Equal(IO.File.ReadAllText(before), IO.File.ReadAllText(after))

        Dim id As ObjectId = CurbReturn.GetDictionaryId(db, True)
        Assert.NotEqual(ObjectId.Null, id)
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim nod As DBDictionary = tr.GetObject(db.NamedObjectsDictionaryId, OpenMode.ForRead)
            Assert.Equal(id, nod.GetAt(CurbReturn.DictionaryName))
            Assert.IsType(Of DBDictionary)(tr.GetObject(id, OpenMode.ForRead))
        End Using
        ' A second call with create returns the same dictionary rather than adding another.
        Assert.Equal(id, CurbReturn.GetDictionaryId(db, True))
    End Sub

    ' Oak Avenue falling at 2% (108 at station 0): both ends at 103.02, the grade lines rise from
    ' both ends alike, 0.02 and 0.02 back, and meet half-way along the arc.
    <Fact>
    Public Sub CreateBreaksTheGradeWhereEqualGradesMeet()
        ' Oak Avenue now falls from 108 to 100, so its end is 108 − 0.02 × 237 − 0.24 = 103.02,
        ' the same as the start 100 + 3.26 − 0.24.
        Dim doc As Document = OpenDrawing(CrossingRoadways.Replace("elevation='106'/><PVI station='400' elevation='102'", "elevation='108'/><PVI station='400' elevation='100'"))
        Dim cr As New CurbReturn
        Assert.True(cr.Create(doc.Database, Road("Downtown", "Main Street"), Road("Downtown", "Oak Avenue"), New CurbReturn.CurbReturnParameters, "0", "Standard", "Standard"))
        ' Half of the arc length 25π/2 is ≈ 19.635.
        Dim half As Double = 25 * Math.PI / 4
        Dim pvis = CType(cr.Profile, AeccProfile).PVIs.Cast(Of AeccProfilePVI)().ToList()
        Assert.Equal(3, pvis.Count)
        ' The break elevation is 103.02 + 0.02 × 19.635 ≈ 103.413.
        Assert.Equal(half, pvis(1).Station, 6) : Assert.Equal(103.02 + 0.02 * half, pvis(1).Elevation, 6)
    End Sub

    ' North-west corner, defaults (radius 25, widths 12, slopes -0.02): PC (163,212), PT (188,237),
    ' centre (163,237); start 100 + 0.02 * 163 - 0.24 = 103.02, end 106 - 0.01 * 237 - 0.24 = 103.39.
    <Fact>
    Public Sub CreateAddsAlignmentProfileAndRecord()
        Dim doc As Document = OpenDrawing(CrossingRoadways.Replace("<AeccAlignment handle='13' owner='10'", "<AeccSite handle='20' name='Uptown'/><AeccAlignment handle='13' owner='20'"))
        Const name As String = "Curb Return Main Street-Main Street FG-Oak Avenue-Oak Avenue FG-2"
        ' The arc length 25π/2 is ≈ 39.270.
        Dim len As Double = 25 * Math.PI / 2
        Dim check As Action =
            Sub()
                Dim aligns As AeccAlignments = Utilities.GetAeccApplication().ActiveDocument.Sites.Item("Downtown").Alignments
                Assert.Equal(2, aligns.Count)
                Dim a As AeccAlignment = aligns.Item(name)
                Assert.Equal(1, a.Entities.Count)
                Assert.Equal(25, CType(a.Entities.Item(0), AeccAlignmentArc).Radius)
                Assert.Equal(len, a.Length, 6)
                Dim sta, off As Double
                a.StationOffsetEx(163 + 25 * Math.Sqrt(0.5), 237 - 25 * Math.Sqrt(0.5), 0.001, sta, off)
                Assert.Equal(len / 2, sta, 6) : Assert.Equal(0, off, 6)
                a.StationOffsetEx(188, 237, 0.001, sta, off)
                Assert.Equal(len, sta, 6) : Assert.Equal(0, off, 6)

                Dim pvis = a.Profiles.Item(CurbReturn.ProfileName).PVIs.Cast(Of AeccProfilePVI)().ToList()
                ' The grade lines meet at (0.37 + 0.3927) / 0.03 ≈ 25.424, where both give ≈
                ' 103.528.
                Dim brk As Double = (103.39 - 103.02 + 0.01 * len) / (0.02 + 0.01)
                Assert.Equal(3, pvis.Count)
                Assert.Equal(0, pvis(0).Station, 6) : Assert.Equal(103.02, pvis(0).Elevation, 6)
                Assert.Equal(brk, pvis(1).Station, 6) : Assert.Equal(103.02 + 0.02 * brk, pvis(1).Elevation, 6)
                Assert.Equal(103.39 + 0.01 * (len - brk), pvis(1).Elevation, 6)
                Assert.Equal(len, pvis(2).Station, 6) : Assert.Equal(103.39, pvis(2).Elevation, 6)

                Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    Dim dict As DBDictionary = tr.GetObject(CurbReturn.GetDictionaryId(db, False), OpenMode.ForRead)
                    Dim x As Xrecord = tr.GetObject(dict.GetAt(name), OpenMode.ForRead)
                    ' The stored record holds eight values, one for each parameter.
                    Assert.Equal(8, x.Data.AsArray().Length)
                    Dim p As New CurbReturn.CurbReturnParameters(x)
                    Assert.Equal(CurbReturn.CurbReturnEnum.MainLeftSecondaryLeft, p.Location)
                    Assert.Equal(25, p.Radius)
                    Assert.Equal(12, p.SecondaryWidth)
                    Assert.Equal(-0.02, p.SecondaryElevationParameter)
                End Using
            End Sub

        ' Building the same corner twice must show no message and still leave two alignments, so
        ' the second Create replaces the first curb return rather than adding another.
        For i As Integer = 1 To 2
            Dim ok As Boolean
            Assert.Empty(MessagesFrom(Sub() ok = New CurbReturn().Create(doc.Database, Road("Downtown", "Main Street"), Road("Uptown", "Oak Avenue"), New CurbReturn.CurbReturnParameters, "0", "Standard", "Standard")))
            Assert.True(ok)
            check()
        Next

        ' A unique temp name keeps runs from sharing a file; after reopening, the same checks must
        ' pass on what was read back from it.
        Dim saved As String = IO.Path.Combine(IO.Path.GetTempPath(), "ib-test-" & Guid.NewGuid().ToString("N") & ".xml")
        doc.Database.SaveAs(saved, DwgVersion.AC1021)
        Application.DocumentManager.Open(saved)
        check()
    End Sub

End Class
