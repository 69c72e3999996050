Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AECC.Interop.Land
Imports Fenritia.Civil3D

''' <summary>
''' These tests drive the intersection command end to end through its dialog, then check the
''' alignments, profiles and curb return records it leaves in the drawing.
''' </summary>
Public Class CommandTests
    ''' <summary>
    ''' Each curb return's alignment and record are named with this prefix (primary alignment, its
    ''' profile, secondary alignment, its profile) plus the corner number 1 to 4, and the tests
    ''' expect that number to equal the record's CurbReturnEnum location.
    ''' </summary>
    Private Const BaseName As String = "Curb Return Main Street-Main Street FG-Oak Avenue-Oak Avenue FG-"

    ''' <summary>Runs the command as the host does; the dialog it shows is handed to onDialog.</summary>
    Private Shared Sub RunCommand(ByVal onDialog As Action(Of Form))
        ' The command blocks inside its dialog, so the dialog is reached by polling every 100 ms;
        ' the Tick handler only runs while the dialog's message loop is pumping.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                ' A form that is not yet visible is skipped and tried again on the next tick.
                Dim f As Form = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Visible AndAlso x.Name = "IntersectionForm")
                If f Is Nothing Then Return
                ' The timer is stopped before the callback so the same dialog is handed over once,
                ' even if the callback takes longer than a tick.
                timer.Stop()
                onDialog(f)
            End Sub
        timer.Start()
        Dim command As New Fenritia.IntersectionBuilder.IntersectionBuilderCommand
        command.IntersectionBuilder()
        ' If the dialog never appears, the timer keeps ticking until the command returns and it is
        ' disposed here.
        timer.Dispose()
    End Sub

    Private Shared Function Find(Of T As Control)(ByVal f As Form, ByVal name As String) As T
        ' The search includes nested controls and takes the first match; a missing name throws
        ' IndexOutOfRangeException, and a control of another type throws InvalidCastException.
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Function Site() As AeccSite
        ' The tests place the roadways and the new curb returns in the drawing's first site.
        Return Utilities.GetAeccApplication().ActiveDocument.Sites.Item(0)
    End Function

    <Fact>
    Public Sub OkCreatesCurbReturnsAndRerunShowsThem()
        Dim doc As Document = OpenDrawing(CrossingRoadways)
        RunCommand(Sub(f)
                       ' The two set-all buttons copy the typed radius and width to all four
                       ' corners before OK builds them.
                       Find(Of TextBox)(f, "RadiusAll").Text = "30"
                       Find(Of Button)(f, "RadiusSetAll").PerformClick()
                       Find(Of TextBox)(f, "WidthAll").Text = "10"
                       Find(Of Button)(f, "WidthSetAll").PerformClick()
                       Find(Of Button)(f, "OKButton").PerformClick()
                   End Sub)

        Dim aligns As AeccAlignments = Site().Alignments
        ' Six alignments: the two roadways plus one curb return for each of the four corners.
        Assert.Equal(6, aligns.Count)
        ' North-west corner: kerb lines y = 210 and x = 190, centre (160,240), PC (160,210), PT (190,240).
        Dim nw As AeccAlignment = aligns.Item(BaseName & "2")
        Assert.Equal(30, CType(nw.Entities.Item(0), AeccAlignmentArc).Radius)
        ' A quarter circle of radius 30 is 30π/2 ≈ 47.124 long.
        Assert.Equal(30 * Math.PI / 2, nw.Length, 6)
        Dim sta, off As Double
        nw.StationOffsetEx(160, 210, 0.001, sta, off)
        Assert.Equal(0, sta, 6) : Assert.Equal(0, off, 6)
        nw.StationOffsetEx(190, 240, 0.001, sta, off)
        Assert.Equal(nw.Length, sta, 6) : Assert.Equal(0, off, 6)
        ' The arc's midpoint lies 45° round from the centre, at (181.213, 218.787), so its station
        ' must be half the length.
        nw.StationOffsetEx(160 + 30 / Math.Sqrt(2), 240 - 30 / Math.Sqrt(2), 0.001, sta, off)
        Assert.Equal(nw.Length / 2, sta, 6) : Assert.Equal(0, off, 6)

        ' Start: Main at 160 (103.2) - 0.02 * 10; end: Oak at 240 (103.6) - 0.02 * 10; grades +0.02 and 0.01 back.
        Dim pvis = nw.Profiles.Item(CurbReturn.ProfileName).PVIs.Cast(Of AeccProfilePVI)().ToList()
        Assert.Equal(3, pvis.Count)
        Assert.Equal(103.0, pvis(0).Elevation, 6)
        Assert.Equal(103.4, pvis(2).Elevation, 6)
        Assert.Equal(nw.Length, pvis(2).Station, 6)
        ' The start grade line is 103.0 + 0.02·s and the end line is 103.4 + 0.01·(L − s); they
        ' meet where 0.03·s = 0.4 + 0.01·L, so with L ≈ 47.124, s ≈ 29.041 and the elevation there
        ' is ≈ 103.581.
        Dim breakSta As Double = (103.4 - 103.0 + 0.01 * nw.Length) / 0.03
        Assert.Equal(breakSta, pvis(1).Station, 6)
        Assert.Equal(103.0 + 0.02 * breakSta, pvis(1).Elevation, 6)

        Dim db As Database = doc.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim dict As DBDictionary = tr.GetObject(CurbReturn.GetDictionaryId(db, False), OpenMode.ForRead)
            For loc As Integer = 1 To 4
                ' Each record holds the dialog's settings for one corner and is rebuilt from its
                ' Xrecord.
                Dim p As New CurbReturn.CurbReturnParameters(tr.GetObject(dict.GetAt(BaseName & loc), OpenMode.ForRead))
                Assert.Equal(CType(loc, CurbReturn.CurbReturnEnum), p.Location)
                Assert.Equal(30, p.Radius)
                Assert.Equal(10, p.PrimaryWidth)
                Assert.Equal(10, p.SecondaryWidth)
            Next
        End Using

        ' The drawing is saved and reopened, so the second run has to read the corners back from
        ' the stored records.
        db.SaveAs(doc.Name, DwgVersion.AC1021)
        Application.DocumentManager.Open(doc.Name)
        Dim shown As New List(Of String)
        RunCommand(Sub(f)
                       ' For each corner, the row collects its check box, its radius and its
                       ' primary width (Distance).
                       For Each corner In {"UpperLeft", "UpperRight", "LowerLeft", "LowerRight"}
                           shown.Add(Find(Of CheckBox)(f, corner & "Check").Checked & " " & Find(Of TextBox)(f, corner & "Radius").Text & " " &
                                     Find(Of Controls.SlopeElevationControl)(f, corner & "PrimarySlopeElev").Distance)
                       Next
                       Find(Of Button)(f, "CancelBtn").PerformClick()
                   End Sub)
        Assert.Equal({"True 30 10", "True 30 10", "True 30 10", "True 30 10"}, shown)
        Assert.Equal(6, Site().Alignments.Count)
    End Sub

    <Fact>
    Public Sub SideStoredByElevationIsShownAgainAndKept()
        Dim doc As Document = OpenDrawing(CrossingRoadways)
        RunCommand(Sub(f)
                       Dim side = Find(Of Controls.SlopeElevationControl)(f, "UpperRightSecondarySlopeElev")
                       ' Only the upper right corner's secondary side is switched to a fixed
                       ' elevation; every other side keeps its default.
                       side.Method = CurbReturn.ElevationMethodEnum.ByElevation
                       side.Elevation = 104
                       Find(Of Button)(f, "OKButton").PerformClick()
                   End Sub)
        doc.Database.SaveAs(doc.Name, DwgVersion.AC1021)
        doc = Application.DocumentManager.Open(doc.Name)
        Dim shown As String = Nothing
        RunCommand(Sub(f)
                       Dim side = Find(Of Controls.SlopeElevationControl)(f, "UpperRightSecondarySlopeElev")
                       shown = side.Method.ToString() & " " & side.Elevation
                       ' The second OK rebuilds the corner from the reloaded settings, so the
                       ' stored elevation must survive a round trip through the dialog.
                       Find(Of Button)(f, "OKButton").PerformClick()
                   End Sub)
        Assert.Equal("ByElevation 104", shown)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim dict As DBDictionary = tr.GetObject(CurbReturn.GetDictionaryId(doc.Database, False), OpenMode.ForRead)
            ' The upper right corner is record 1.
            Dim p As New CurbReturn.CurbReturnParameters(tr.GetObject(dict.GetAt(BaseName & "1"), OpenMode.ForRead))
            Assert.Equal(CurbReturn.ElevationMethodEnum.ByElevation, p.SecondaryElevationMethod)
            Assert.Equal(104, p.SecondaryElevationParameter)
        End Using
        Dim pvis = Site().Alignments.Item(BaseName & "1").Profiles.Item(CurbReturn.ProfileName).PVIs.Cast(Of AeccProfilePVI)()
        ' The secondary side is the arc's end (PT), so the last PVI takes the fixed elevation 104.
        Assert.Equal(104, pvis.Last().Elevation, 6)
    End Sub

    <Fact>
    Public Sub CancelLeavesTheDrawingAsItWas()
        Dim doc As Document = OpenDrawing(CrossingRoadways)
        RunCommand(Sub(f) Find(Of Button)(f, "CancelBtn").PerformClick())
        ' Only the two roadway alignments remain after Cancel.
        Assert.Equal(2, Site().Alignments.Count)
        ' The record dictionary is looked up without creating it, and it must not exist at all.
        Assert.True(CurbReturn.GetDictionaryId(doc.Database, False).IsNull)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim ms As BlockTableRecord = tr.GetObject(CType(tr.GetObject(doc.Database.BlockTableId, OpenMode.ForRead), BlockTable)(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            ' Model space must hold no entity after Cancel.
            Assert.Empty(ms)
        End Using
    End Sub
End Class
