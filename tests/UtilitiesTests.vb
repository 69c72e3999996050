Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.Pipe
Imports Fenritia.Civil3D

''' <summary>
''' Checks the pipe-network, prompt, selection and object-copying helpers against small drawings
''' written as text and opened as the active document. Each test opens a fresh drawing, then reads
''' objects back by handle: as COM objects through Obj, or as database objects through Open. Drawing
''' files are read into a separate Database with Read. Prompt answers are queued on Console.In with
''' Answer before each call, and Output captures what the call prints so the text can be asserted.
''' In the pipe expectations a pipe's end points are centre-line elevations, so each invert is the
''' point Z minus half the pipe height.
''' </summary>
Public Class UtilitiesTests

    ''' <summary>Manholes A-B-C in a row, D south of B. P1 flows A to B (PID 12 inch, PIH ignored), P3 runs
    ''' both ways from B to D (PID 6 inch), P2 is drawn from C to B and flows from B to C (PIH 2 ft).</summary>
    Private Const Network As String =
        "<AeccPipeNetwork handle='20' name='Storm'/>" &
        "<AeccStructure handle='21' owner='20' name='A'/><AeccStructure handle='22' owner='20' name='B'/>" &
        "<AeccStructure handle='23' owner='20' name='C'/><AeccStructure handle='26' owner='20' name='D'/>" &
        "<AeccPipe handle='24' owner='20' name='P1' start='0,0,100' end='100,0,98' flow='aeccPipeFlowUpstreamToDownstream' startStructure='21' endStructure='22'>" &
        "<Field name='PID' tag='12' units='inch'/><Field name='PIH' tag='30' units='inch'/></AeccPipe>" &
        "<AeccPipe handle='25' owner='20' name='P3' start='100,0,98.25' end='100,-50,97.75' flow='aeccPipeFlowBidirectional' startStructure='22' endStructure='26'>" &
        "<Field name='PID' tag='6' units='inch'/></AeccPipe>" &
        "<AeccPipe handle='27' owner='20' name='P2' start='200,0,96' end='100,0,97.5' flow='aeccPipeFlowDownstreamToUpstream' startStructure='23' endStructure='22'>" &
        "<Field name='PIH' tag='2' units='ft'/></AeccPipe>"

    ''' <summary>The object with that handle in the active drawing, as the COM document gives it.</summary>
    Private Shared Function Obj(ByVal handle As Long) As Object
        ' Looks the handle up in the COM document of the active drawing, so the same handle gives
        ' the same object across calls, which Assert.Same depends on.
        Return Utilities.GetAeccApplication().ActiveDocument.ObjectIdToObject(handle)
    End Function

    ''' <summary>
    ''' Opens read-only through the database's transaction manager; passing False means a handle
    ''' missing from the database is not created.
    ''' </summary>
    Private Shared Function Open(ByVal db As Database, ByVal handle As Long) As Object
        Return db.TransactionManager.GetObject(db.GetObjectId(False, New Handle(handle), 0), OpenMode.ForRead)
    End Function

    ''' <summary>A drawing file read into a database of its own, beside the open one.</summary>
    Private Shared Function Read(ByVal path As String) As Database
        ' Builds a database with no default contents and no document, then fills it from the file
        ' with shared read access and no password.
        Dim db As New Database(False, True)
        db.ReadDwgFile(path, IO.FileShare.Read, True, Nothing)
        Return db
    End Function

    ''' <summary>
    ''' Redirects Console.Out into a StringWriter while the action runs and returns everything it
    ''' printed.
    ''' </summary>
    Private Shared Function Output(ByVal action As Action) As String
        Dim w As New IO.StringWriter, old As IO.TextWriter = Console.Out
        Console.SetOut(w)
        Try
            action()
        Finally
            ' The restore sits in Finally so a throwing action does not leave later tests writing
            ' into the captured writer.
            Console.SetOut(old)
        End Try
        Return w.ToString()
    End Function

    <Fact>
    Public Sub InvertsFollowFlowDirection()
        OpenDrawing(Network)
        Dim p1 = Obj(&H24), p2 = Obj(&H27), p3 = Obj(&H25)
        ' P1 has both PID (12 in) and PIH (30 in), and its expected height is 1.0, so PID wins. P2
        ' has only PIH, 2 ft, so its height is 2.0.
        Assert.Equal(1.0, Utilities.Pipes.GetHeight(p1))
        Assert.Equal(2.0, Utilities.Pipes.GetHeight(p2))
        ' The start invert is the start Z 100 less half of the 1.0 height, giving 99.5. The end
        ' invert is 98 − 0.5 = 97.5.
        Assert.Equal(99.5, Utilities.Pipes.StartInvert(p1))
        Assert.Equal(97.5, Utilities.Pipes.EndInvert(p1))
        Assert.Equal(99.5, Utilities.Pipes.UpstreamInvert(p1))
        Assert.Equal(97.5, Utilities.Pipes.DownstreamInvert(p1))
        ' P2 runs from start Z 96 to end Z 97.5 with height 2, so its inverts are 95 at the start
        ' and 96.5 at the end. Because it flows downstream to upstream, its upstream invert is the
        ' end one.
        Assert.Equal(96.5, Utilities.Pipes.UpstreamInvert(p2))
        Assert.Equal(95.0, Utilities.Pipes.DownstreamInvert(p2))
        ' P3 is bidirectional and is expected to treat its start as upstream: 98.25 less half of
        ' 0.5 ft gives 98.0.
        Assert.Equal(98.0, Utilities.Pipes.UpstreamInvert(p3))
    End Sub

    <Fact>
    Public Sub StructuresGiveInvertsAndOutlet()
        OpenDrawing(Network)
        Dim p1 = Obj(&H24), a = Obj(&H21), b = Obj(&H22), c = Obj(&H23)
        ' A is P1's start structure and B its end structure, so each gives the invert at that end.
        ' C is not on P1, and the call throws with that message.
        Assert.Equal(99.5, Utilities.Pipes.InvertAtStructure(p1, a))
        Assert.Equal(97.5, Utilities.Pipes.InvertAtStructure(p1, b))
        Assert.Equal("Pipe and structure not connected", Assert.Throws(Of Exception)(Function() Utilities.Pipes.InvertAtStructure(p1, c)).Message)
        Assert.Same(p1, Utilities.Pipes.GetPipeOut(a))
        ' B has P3 (bidirectional) and P2 (flowing B to C) leaving it, and only P2 is expected as
        ' the outlet. C only receives P2, so it has no outlet.
        Assert.Same(Obj(&H27), Utilities.Pipes.GetPipeOut(b))
        Assert.Null(Utilities.Pipes.GetPipeOut(c))
    End Sub

    <Fact>
    Public Sub SetInvertHoldsSlopeOrElevation()
        OpenDrawing(Network)
        Dim p1 As AeccPipe = Obj(&H24)
        ' With HoldSlope, the start invert moves to 95 (centre 95.5) and the end shifts by the
        ' same −4.5, from 98 to 93.5.
        Utilities.Pipes.SetInvert(Obj(&H21), p1, 95, Utilities.Pipes.MatchInvertMethodEnum.HoldSlope)
        Assert.Equal(95.5, p1.StartPoint.Z, 9)
        Assert.Equal(93.5, p1.EndPoint.Z, 9)
        ' With HoldElevation at B, only the end moves: invert 94, centre 94.5. The start stays at
        ' 95.5.
        Utilities.Pipes.SetInvert(Obj(&H22), p1, 94, Utilities.Pipes.MatchInvertMethodEnum.HoldElevation)
        Assert.Equal(95.5, p1.StartPoint.Z, 9)
        Assert.Equal(94.5, p1.EndPoint.Z, 9)
    End Sub

    <Fact>
    Public Sub MatchInvertsSetsPipesIntoAndOutOfStructure()
        OpenDrawing(Network)
        Dim b = Obj(&H22), p1 = Obj(&H24), p2 = Obj(&H27), p3 = Obj(&H25)
        ' With InvertIn, the pipes entering B (P1 and bidirectional P3) are set to 96.5, which is
        ' P2's invert at B, not the 0 passed. HoldElevation leaves their far ends at 100 and
        ' 97.75.
        Utilities.Pipes.MatchInverts(b, Utilities.Pipes.ModifyInvertEnum.InvertIn, Utilities.Pipes.MatchInvertMethodEnum.HoldElevation, 0)
        Assert.Equal(96.5, Utilities.Pipes.EndInvert(p1), 9)
        Assert.Equal(100.0, p1.StartPoint.Z)
        Assert.Equal(96.5, Utilities.Pipes.StartInvert(p3), 9)
        Assert.Equal(97.75, p3.EndPoint.Z)
        Assert.Equal(96.5, Utilities.Pipes.EndInvert(p2))
        ' With InvertOut, outlet P2's invert at B becomes the given 95. HoldSlope moves its C end
        ' by the same −1.5, from 95 to 93.5. The inflow P1 is left as set above.
        Utilities.Pipes.MatchInverts(b, Utilities.Pipes.ModifyInvertEnum.InvertOut, Utilities.Pipes.MatchInvertMethodEnum.HoldSlope, 95)
        Assert.Equal(95.0, Utilities.Pipes.EndInvert(p2), 9)
        Assert.Equal(93.5, Utilities.Pipes.StartInvert(p2), 9)
        Assert.Equal(96.5, Utilities.Pipes.EndInvert(p1), 9)
    End Sub

    <Fact>
    Public Sub PointAndObjectPrompts()
        Dim db As Database = OpenDrawing(CrossingRoadways).Database
        ' Each Answer queues the next prompt's reply. "cancel" makes the point prompt return
        ' Nothing and the object prompt return ObjectId.Null.
        Answer("10,20,5")
        Assert.Equal(New Double() {10, 20, 5}, Utilities.Selection.SelectPoint("Pick a point"))
        Answer("cancel")
        Assert.Null(Utilities.Selection.SelectPoint("Pick a point"))
        ' The object reply is a hex handle, so "11" selects Main Street, handle &H11.
        Answer("11")
        Assert.Equal(db.GetObjectId(False, New Handle(&H11), 0), Utilities.Selection.SelectObject("Pick"))
        Answer("cancel")
        Assert.Equal(ObjectId.Null, Utilities.Selection.SelectObject("Pick"))
    End Sub

    <Fact>
    Public Sub TypedSelectionsCheckTheType()
        OpenDrawing(CrossingRoadways & "<AeccProfileView handle='30' name='PV 1'/><AeccStructure handle='31' name='MH 1'/><AeccParcel handle='32' name='Lot 7'/>")
        Dim kinds As New List(Of Tuple(Of Func(Of String, Object), String, String, String)) From {
            Tuple.Create(Of Func(Of String, Object), String, String, String)(Function(p) Utilities.Selection.SelectProfileView(p), "30", "PV 1", "a profile view."),
            Tuple.Create(Of Func(Of String, Object), String, String, String)(Function(p) Utilities.Selection.SelectAlignment(p), "11", "Main Street", "an alignment."),
            Tuple.Create(Of Func(Of String, Object), String, String, String)(Function(p) Utilities.Selection.SelectStructure(p), "31", "MH 1", "a structure."),
            Tuple.Create(Of Func(Of String, Object), String, String, String)(Function(p) Utilities.Selection.SelectParcel(p), "32", "Lot 7", "a parcel.")}
        ' Each entry holds the selector, a handle in hex text, the name printed on success, and
        ' the type wording used in the error. Item2 is parsed base 16 so it can be compared with
        ' the object Obj returns.
        For Each k In kinds
            Dim r As Object = Nothing
            Answer(k.Item2)
            Assert.Contains(k.Item3 & " Selected", Output(Sub() r = k.Item1("Select")))
            Assert.Same(Obj(Convert.ToInt64(k.Item2, 16)), r)
            ' "10" is the site, which matches none of these types, so the selector prints the type
            ' error. The extra "cancel" answers any further prompt, and the expected result is
            ' Nothing.
            Answer("10", "cancel")
            Assert.Contains("Error: Selected object is not " & k.Item4, Output(Sub() r = k.Item1("Select")))
            Assert.Null(r)
        Next
    End Sub

    <Fact>
    Public Sub ApplicationsComeFromTheirProgIds()
        OpenDrawing("<AeccSite handle='10' name='Riverside'/>")
        Assert.Same(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication, Utilities.GetAcadApplication())
        Dim aecc As Object = Utilities.GetAeccApplication()
        Assert.IsType(Of Autodesk.AECC.Interop.UiLand.AeccApplication)(aecc)
        ' Reading the site name through the returned application shows that its active document is
        ' the drawing just opened.
        Assert.Equal("Riverside", aecc.ActiveDocument.Sites.Item(0).Name)
        Assert.IsType(Of Autodesk.AECC.Interop.UiRoadway.AeccRoadwayApplication)(Utilities.GetRoadwayApplication())
        Assert.IsType(Of Autodesk.AECC.Interop.UiPipe.AeccPipeApplication)(Utilities.GetPipeApplication())
    End Sub

    <Fact>
    Public Sub HandleJoinsHalves()
        ' The second argument is the high 32 bits: 1 × 2^32 + 5 = 4294967301.
        Assert.Equal(4294967301L, Utilities.ToLong(5, 1))
        Assert.Equal(4294967301L, Utilities.CreateHandle(5, 1).Value)
    End Sub

    <Fact>
    Public Sub WblockObjectClonesIntoOwner()
        Dim db As Database = OpenDrawing(CrossingRoadways).Database
        Dim main As ObjectId = db.GetObjectId(False, New Handle(&H11), 0), oak As ObjectId = db.GetObjectId(False, New Handle(&H13), 0)
        ' The copy of Main Street FG goes under Oak Avenue. Its elevation at station 200 is 100 +
        ' 0.02 × 200 = 104, matching the source.
        Dim copy As AeccProfile = Open(db, Utilities.WblockObject(db.GetObjectId(False, New Handle(&H12), 0), oak).Handle.Value)
        Assert.Equal("Main Street FG", copy.Name)
        Assert.Equal(104.0, copy.ElevationAt(200))
        Assert.Equal(oak, copy.OwnerId)
        Assert.NotEqual("12", copy.Handle)
        Dim byHandle As AeccProfile = Open(db, Utilities.WblockObject(db, New Handle(&H14), main).Handle.Value)
        Assert.Equal("Oak Avenue FG", byHandle.Name)
        Assert.Equal(main, byHandle.OwnerId)
        ' Handle &H99 is not in the drawing, so the handle overload fails with DeletedEntry.
        Dim ex = Assert.Throws(Of Autodesk.AutoCAD.Runtime.Exception)(Function() Utilities.WblockObject(db, New Handle(&H99), main))
        Assert.Equal(Autodesk.AutoCAD.Runtime.ErrorStatus.DeletedEntry, ex.ErrorStatus)
    End Sub

    ''' <summary>The source drawing is read from its own file, not the open one: both drawing-file
    ''' overloads clone its Elm Road, not the open drawing's Main Street at the same handle.</summary>
    <Fact>
    Public Sub WblockObjectClonesFromTheSourceDrawingIntoDrawingFiles()
        OpenDrawing(CrossingRoadways)
        Dim srcdb As Database = Read(WriteDrawing("<AeccSite handle='10' name='Uptown'/><AeccAlignment handle='11' owner='10' name='Elm Road'><Tangent start='0,0' end='300,0'/></AeccAlignment>"))
        ' An empty drawing file; without a target handle, the clone lands in that file's model
        ' space.
        Dim path As String = WriteDrawing("")
        Dim h As Handle = Utilities.WblockObject(path, srcdb, New Handle(&H11))
        Dim target As Database = Read(path)
        Dim a As AeccAlignment = Open(target, h.Value)
        Assert.Equal("Elm Road", a.Name)
        Assert.Equal(300.0, a.Length)
        Dim bt As BlockTable = Open(target, target.BlockTableId.Handle.Value)
        Assert.Equal(bt(BlockTableRecord.ModelSpace), a.OwnerId)

        path = WriteDrawing(CrossingRoadways)
        ' With a target handle, the clone takes &H13's place in the file, keeping that handle and
        ' Oak Avenue's parent site.
        Utilities.WblockObject(path, srcdb, New Handle(&H11), New Handle(&H13))
        target = Read(path)
        Dim replaced As AeccAlignment = Open(target, &H13)
        Assert.Equal("Elm Road", replaced.Name)
        Assert.Equal("Downtown", replaced.Parent.Name)
    End Sub

    <Fact>
    Public Sub ReplaceKeepsTargetHandleInDrawingFile()
        Dim path As String = WriteDrawing(CrossingRoadways)
        OpenDrawing("<AeccSite handle='10' name='Uptown'/><AeccAlignment handle='11' owner='10' name='Elm Road'><Tangent start='0,0' end='300,0'/></AeccAlignment>" &
                    "<AeccProfile handle='12' owner='11' name='Elm Road FG'><PVI station='0' elevation='50'/><PVI station='300' elevation='56'/></AeccProfile>")
        ' Alignment &H13 in the file gets Elm Road's name and 300 length, but keeps its site and
        ' its own profile, Oak Avenue FG.
        Utilities.ReplaceAlignment(path, Obj(&H11), New Handle(&H13))
        Utilities.ReplaceProfile(path, Obj(&H12), New Handle(&H12))
        Dim db As Database = Read(path)
        Dim elm As AeccAlignment = Open(db, &H13)
        Assert.Equal("Elm Road", elm.Name)
        Assert.Equal(300.0, elm.Length)
        Assert.Equal("Downtown", elm.Parent.Name)
        Assert.Equal("Oak Avenue FG", elm.Profiles.Single().Name)
        Dim fg As AeccProfile = Open(db, &H12)
        Assert.Equal("Elm Road FG", fg.Name)
        ' Elm Road FG rises 6 over 300, so at 150 it reads 50 + 3 = 53. Its owner in the file
        ' stays Main Street.
        Assert.Equal(53.0, fg.ElevationAt(150))
        Assert.Equal("Main Street", Open(db, fg.OwnerId.Handle.Value).Name)
    End Sub

    <Fact>
    Public Sub CopyKeepsTargetHandle()
        OpenDrawing(CrossingRoadways)
        ' The copy keeps the target's handle &H14 but takes the source's name and grades, so at
        ' 200 it reads 104.
        Utilities.CopyProfile(Obj(&H12), Obj(&H14))
        Dim fg As AeccProfile = Obj(&H14)
        Assert.Equal("Main Street FG", fg.Name)
        Assert.Equal(104.0, fg.ElevationAt(200))
        Utilities.CopyAlignment(Obj(&H11), Obj(&H13))
        Dim a As AeccAlignment = Obj(&H13)
        Dim station, offset As Double
        ' After the copy, &H13 runs east like Main Street: the point (100,210) lies at station
        ' 100, and 10 units left of the line gives offset −10.
        a.StationOffsetEx(100, 210, 0, station, offset)
        Assert.Equal("Main Street", a.Name)
        Assert.Equal(100.0, station)
        Assert.Equal(-10.0, offset)
        ' The alignment keeps its own profile &H14, and the site still has 2 alignments, so
        ' nothing was added.
        Assert.Same(fg, a.Profiles.Single())
        Assert.Equal(2, a.Parent.Alignments.Count)
    End Sub

End Class
