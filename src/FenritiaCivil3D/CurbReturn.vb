' Builds a curb return (a circular fillet between two crossing roadway alignments) as a Civil 3D
' alignment with its own finished-grade profile, and stores its inputs in the drawing. Compute
' runs ComputeFillet, which finds the crossing and offsets each alignment by road width and then
' by radius to locate the arc center. From that center it derives the tangent points, their
' stations, the arc direction and the end elevations into a CurveParameters. Create runs Compute,
' builds or reuses an alignment and a "Curb Return" profile from that data, and calls Save, which
' writes the parameters as an Xrecord into a named dictionary keyed by the alignment name. The
' roadways and parameters stored by a successful Compute are shared state that the private naming
' helpers, CreateAlignment, CreateProfile and Save all read, so Compute must succeed first.
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Runtime.InteropServices
Imports System.Math
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AECC.Interop.Land

Public Class CurbReturn

    ''' <summary>
    ''' Builds the name shared by the four corners of one intersection from the four Name values,
    ''' with colons removed. Only the alignments are checked for Nothing; a Nothing profile fails
    ''' when its Name is read. Example: alignments "Main" and "Oak" with profiles "FG1" and "FG2"
    ''' give "Curb Return Main-FG1-Oak-FG2".
    ''' </summary>
    Public Shared Function ComputeBaseName(ByVal Primary As Object, ByVal PrimaryProfile As Object, ByVal Secondary As Object, ByVal SecondaryProfile As Object) As String
        If IsNothing(Primary) Or IsNothing(Secondary) Then
            Throw New System.Exception("Alignments must not be null.")
        End If
        Dim retVal As String = "Curb Return " & Primary.Name & "-" & PrimaryProfile.Name & "-" & Secondary.Name & "-" & SecondaryProfile.Name
        retVal = retVal.Replace(":", "")
        ComputeBaseName = retVal
    End Function
    ''' <summary>
    ''' Appends the corner to the base name; concatenating the enum yields its numeric value, so
    ''' MainLeftSecondaryLeft adds "-2". This name is both the Civil 3D alignment name and the
    ''' dictionary key used in Save.
    ''' </summary>
    Public Shared Function ComputeAlignmentName(ByVal Primary As Object, ByVal PrimaryProfile As Object, ByVal Secondary As Object, ByVal SecondaryProfile As Object, ByVal Loc As CurbReturnEnum) As String
        Dim baseName As String = ComputeBaseName(Primary, PrimaryProfile, Secondary, SecondaryProfile)
        If IsNothing(baseName) Then
            Return Nothing
        End If
        Return baseName & "-" & Loc
    End Function
    ''' <summary>
    ''' With BySlope the elevation parameter is a cross slope applied over the road width from the
    ''' road profile; with ByElevation it is the curb elevation itself (see ComputeFillet).
    ''' </summary>
    Public Enum ElevationMethodEnum
        BySlope = 0
        ByElevation = 1
    End Enum
    ''' <summary>
    ''' Quadrant of the crossing that holds the fillet. ComputeFillet maps Right to an offset sign
    ''' of +1 and Left to -1 for each road, and IsClockwise uses the primary side to pick the arc
    ''' direction.
    ''' </summary>
    Public Enum CurbReturnEnum
        MainLeftSecondaryRight = 1
        MainLeftSecondaryLeft = 2
        MainRightSecondaryLeft = 3
        MainRightSecondaryRight = 4
    End Enum
    ''' <summary>
    ''' Inputs for one curb return, persisted as an Xrecord. The defaults are a radius of 25, widths
    ''' of 12 and a cross slope of -0.02 on both roads.
    ''' </summary>
    Public Class CurbReturnParameters
        Public Location As CurbReturnEnum = CurbReturnEnum.MainLeftSecondaryLeft
        Public Radius As Double = 25.0
        Public PrimaryWidth As Double = 12.0
        Public SecondaryWidth As Double = 12.0
        Public PrimaryElevationMethod As ElevationMethodEnum = ElevationMethodEnum.BySlope
        Public PrimaryElevationParameter As Double = -0.02
        Public SecondaryElevationMethod As ElevationMethodEnum = ElevationMethodEnum.BySlope
        Public SecondaryElevationParameter As Double = -0.02

        ''' <summary>
        ''' Writes the eight fields in a fixed order, enums as Int16 and numbers as Real. SetFrom
        ''' reads them back by position, so any reordering or added field must change both methods
        ''' together. SecondaryWidth comes after the primary elevation fields, not next to
        ''' PrimaryWidth.
        ''' </summary>
        Public Function CreateXrecord() As Xrecord
            Dim x As New Xrecord
            Dim rb As New ResultBuffer
            rb.Add(New TypedValue(DxfCode.Int16, Location))
            rb.Add(New TypedValue(DxfCode.Real, Radius))
            rb.Add(New TypedValue(DxfCode.Real, PrimaryWidth))
            rb.Add(New TypedValue(DxfCode.Int16, PrimaryElevationMethod))
            rb.Add(New TypedValue(DxfCode.Real, PrimaryElevationParameter))
            rb.Add(New TypedValue(DxfCode.Real, SecondaryWidth))
            rb.Add(New TypedValue(DxfCode.Int16, SecondaryElevationMethod))
            rb.Add(New TypedValue(DxfCode.Real, SecondaryElevationParameter))
            x.Data = rb
            Return x
        End Function
        ''' <summary>
        ''' Reads by index, so the Xrecord must hold at least the eight values written by
        ''' CreateXrecord, in that order. A shorter or reordered record throws or assigns wrong
        ''' values.
        ''' </summary>
        Public Sub SetFrom(ByVal xrec As Xrecord)

            Dim Data As TypedValue() = xrec.Data.AsArray

            Location = CType(Data(0).Value, CurbReturnEnum)
            Radius = CType(Data(1).Value, Double)
            PrimaryWidth = CType(Data(2).Value, Double)
            PrimaryElevationMethod = CType(Data(3).Value, ElevationMethodEnum)
            PrimaryElevationParameter = CType(Data(4).Value, Double)
            SecondaryWidth = CType(Data(5).Value, Double)
            SecondaryElevationMethod = CType(Data(6).Value, ElevationMethodEnum)
            SecondaryElevationParameter = CType(Data(7).Value, Double)
        End Sub
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Starts from the defaults, then overwrites every field from the record.
        ''' </summary>
        Public Sub New(ByVal xrec As Xrecord)
            me.new()
            SetFrom(xrec)
        End Sub
    End Class
    ''' <summary>
    ''' Pairs a late-bound alignment with the profile used for its elevations. ComputeFillet calls
    ''' IntersectWith, StationOffsetEx and GetLWPolyline on Alignment, and ElevationAt on Profile.
    ''' </summary>
    Public Class IntersectionRoadway
        Public Alignment As Object
        Public Profile As Object
    End Class
    ''' <summary>
    ''' Result of ComputeFillet. PC and PT are the x,y,z tangent points on the primary and secondary
    ''' road edges, and PCStation and PTStation are their stations on those alignments.
    ''' PrimaryStation and SecondaryStation are the stations of the centerline crossing, and the two
    ''' elevations are the curb return's end elevations.
    ''' </summary>
    Public Class CurveParameters
        Public PC() As Double
        Public PT() As Double
        Public Radius As Double
        Public Clockwise As Boolean
        Public PrimaryStation As Double
        Public SecondaryStation As Double
        Public PCStation As Double
        Public PTStation As Double
        Public StartElevation As Double
        Public EndElevation As Double
    End Class
    ''' <summary>
    ''' Set by Compute and cleared again if it fails. The private naming overloads dereference them,
    ''' so they must be set before Save, CreateAlignment or CreateProfile run.
    ''' </summary>
    Private m_PrimaryRoadway As IntersectionRoadway
    Private m_SecondaryRoadway As IntersectionRoadway
    Private m_CurveParams As CurveParameters
    Private m_Parameters As New CurbReturnParameters
    ''' <summary>
    ''' Set by Create when both alignment and profile are built, and Nothing after a failed Create.
    ''' </summary>
    Private m_Alignment As Autodesk.AECC.Interop.Land.AeccAlignment
    Private m_Profile As Autodesk.AECC.Interop.Land.AeccProfile

    Public ReadOnly Property CurveData() As CurveParameters
        Get
            Return m_CurveParams
        End Get
    End Property
    Public Property Parameters() As CurbReturnParameters
        Get
            Return m_Parameters
        End Get
        Set(ByVal value As CurbReturnParameters)
            m_Parameters = value
        End Set
    End Property
    Public ReadOnly Property Alignment()
        Get
            Return m_Alignment
        End Get
    End Property
    Public ReadOnly Property Profile()
        Get
            Return m_Profile
        End Get
    End Property

    ''' <summary>
    ''' Name of the curb return profile on the new alignment. CreateProfile reuses an existing
    ''' profile with this name, matched case-insensitively, instead of adding one.
    ''' </summary>
    Public Const ProfileName As String = "Curb Return"
    ''' <summary>
    ''' Key of the dictionary, inside the named objects dictionary, that holds one Xrecord per curb
    ''' return alignment name.
    ''' </summary>
    Public Const DictionaryName As String = "FENRITIA_CURB_RETURN_DICT"

    ''' <summary>
    ''' Set by a successful Create; until then Save does nothing and returns False.
    ''' </summary>
    Private m_bCreated As Boolean = False
    ''' <summary>
    ''' Replaces the roadways and parameters, then computes the fillet into a fresh CurveParameters.
    ''' On any failure the previous parameters and curve are restored and the roadways are cleared,
    ''' so a failed call leaves no half-computed curve. The params object is stored by reference,
    ''' not copied.
    ''' </summary>
    Public Function Compute(ByVal Primary As IntersectionRoadway, _
        ByVal Secondary As IntersectionRoadway, _
        ByRef params As CurbReturnParameters) As Boolean
        m_PrimaryRoadway = Primary
        m_SecondaryRoadway = Secondary

        ' Kept so they can be put back if ComputeFillet throws.
        Dim oldParams As CurbReturnParameters = m_Parameters
        Dim oldCurve As CurveParameters = m_CurveParams
        m_Parameters = params
        Try
            m_CurveParams = New CurveParameters
            ComputeFillet(params, m_CurveParams)
            If IsNothing(m_CurveParams) Then
                Throw New System.Exception("Error computing fillet")
            End If
        Catch Ex As System.Exception
            m_PrimaryRoadway = Nothing
            m_SecondaryRoadway = Nothing
            m_Parameters = oldParams
            m_CurveParams = oldCurve
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Returns the id of the curb return dictionary, adding it to the named objects dictionary when
    ''' it is missing and create is True. GetAt throws KeyNotFound for a missing key, which triggers
    ''' the creation. Any other error yields ObjectId.Null, and a missing dictionary with create
    ''' False leaves the id at its default value.
    ''' </summary>
    Public Shared Function GetDictionaryId(ByVal db As Database, Optional ByVal create As Boolean = True) As ObjectId

        Dim curveReturnDictId As ObjectId

        Dim transMgr As TransactionManager = db.TransactionManager
        Dim trans As Transaction = transMgr.StartTransaction
        Try
            Dim nod As DBDictionary = trans.GetObject(db.NamedObjectsDictionaryId, OpenMode.ForRead)
            Try
                curveReturnDictId = nod.GetAt(DictionaryName)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                If ex.ErrorStatus = ErrorStatus.KeyNotFound Then
                    If create Then
                        ' The dictionary was opened for read and must be upgraded before SetAt can
                        ' add the entry.
                        nod.UpgradeOpen()
                        Dim curveReturnDict As New DBDictionary
                        curveReturnDictId = nod.SetAt(DictionaryName, curveReturnDict)
                        trans.AddNewlyCreatedDBObject(curveReturnDict, True)
                        ' Only this path commits. When the dictionary already exists, the
                        ' read-only transaction is just disposed.
                        trans.Commit()
                    End If
                Else
                    ' The rethrown error lands in the outer handler, which returns ObjectId.Null.
                    Throw ex
                End If
            End Try
        Catch ex As System.Exception
            curveReturnDictId = ObjectId.Null
        Finally
            trans.Dispose()
        End Try

        Return curveReturnDictId

    End Function

    ''' <summary>
    ''' Computes the fillet, then builds the alignment and profile in the same alignments collection
    ''' as the primary alignment, reached through its Parent, and records the parameters. If
    ''' CreateAlignment returns Nothing, CreateProfile throws on it, which is caught here and
    ''' returns False. The result of Save does not affect the return value.
    ''' </summary>
    Public Function Create(ByVal db As Database, _
                           ByVal Primary As IntersectionRoadway, _
                           ByVal Secondary As IntersectionRoadway, _
                           ByRef params As CurbReturnParameters, _
                           ByRef LayerName As String, _
                           ByRef AlignmentStyle As Object, _
                           ByRef AlignmentLabelStyleSet As Object) As Boolean
        'Create the curb return and write details in the data base

        If Not Compute(Primary, Secondary, params) Then Return False
        Try
            Dim align As AeccAlignments = Primary.Alignment.Parent.Alignments
            m_Alignment = CreateAlignment(align, LayerName, AlignmentStyle, AlignmentLabelStyleSet)
            m_Profile = CreateProfile(m_Alignment)
        Catch ex As System.Exception
            m_Alignment = Nothing
            m_Profile = Nothing
            Return False
        End Try
        ' Save refuses to write until this is set.
        m_bCreated = True

        Save(db)
        Return True
    End Function
    ''' <summary>
    ''' Stores the parameters under the alignment name, so each alignment has at most one record;
    ''' SetAt on an existing key replaces the old record. If the dictionary id is null, GetObject
    ''' throws and Save returns False.
    ''' </summary>
    Public Function Save(ByVal db As Database) As Boolean
        If Not m_bCreated Then Return False

        Dim curveReturnDictId As ObjectId = GetDictionaryId(db)

        Dim transMgr As TransactionManager = db.TransactionManager
        Dim trans As Transaction = transMgr.StartTransaction
        Save = True
        Try
            Dim curveReturnDict As DBDictionary = trans.GetObject(curveReturnDictId, OpenMode.ForWrite)
            Dim xrec As Xrecord = m_Parameters.CreateXrecord
            curveReturnDict.SetAt(ComputeAlignmentName(), xrec)
            ' Registers the new Xrecord with the transaction so it is committed along with the
            ' dictionary change.
            trans.AddNewlyCreatedDBObject(xrec, True)
            trans.Commit()
        Catch ex As System.Exception
            Save = False
        Finally
            trans.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' These overloads read the stored roadways and location, so they fail if Compute has not
    ''' stored roadways.
    ''' </summary>
    Private Function ComputeBaseName() As String
        ComputeBaseName = ComputeBaseName(m_PrimaryRoadway.Alignment, m_PrimaryRoadway.Profile, m_SecondaryRoadway.Alignment, m_SecondaryRoadway.Profile)
    End Function
    Private Function ComputeAlignmentName() As String
        ComputeAlignmentName = ComputeAlignmentName(m_PrimaryRoadway.Alignment, m_PrimaryRoadway.Profile, _
                                                    m_SecondaryRoadway.Alignment, m_SecondaryRoadway.Profile, m_Parameters.Location)
    End Function
    ''' <summary>
    ''' Returns the grade of the profile tangent that contains Station. It walks the PVIs in
    ''' collection order, so it relies on them being in ascending station. It keeps the last PVI
    ''' before the station, stops at the first one after it, and returns that lead PVI's GradeIn.
    ''' Example: PVIs at 0, 100 and 200 with station 150 give the GradeIn at 200, the grade from 100
    ''' to 200. A station on a PVI, or outside the PVI range, throws.
    ''' </summary>
    Private Function SlopeAt(ByVal Profile As AeccProfile, ByVal Station As Double) As Double
        Dim PVILead As AeccProfilePVI = Nothing
        Dim PVITrail As AeccProfilePVI = Nothing
        Dim PVICurrent As AeccProfilePVI = Nothing
        For Each PVICurrent In Profile.PVIs
            If PVICurrent.Station < Station Then
                PVITrail = PVICurrent
            ElseIf PVICurrent.Station > Station Then
                PVILead = PVICurrent
                Exit For
            Else
                Throw New System.Exception("Station falls directly on a PVI")
            End If
        Next
        If IsNothing(PVITrail) Or IsNothing(PVILead) Then
            Throw New System.Exception("Could not determine slope.")
        End If

        Return PVILead.GradeIn

    End Function
    ''' <summary>
    ''' Removes a temporary polyline made by GetLWPolyline and ignores any error, including the null
    ''' reference raised when the polyline was never created.
    ''' </summary>
    Private Shared Sub DeletePolyline(ByVal pline As Autodesk.AutoCAD.Interop.Common.AcadLWPolyline)
        Try
            pline.Delete()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Projects both tangent points onto the primary alignment and compares their stations. For the
    ''' two MainLeft locations the arc is clockwise when PC lies at a higher station than PT; for
    ''' the MainRight ones, when PC lies lower. The offsets are computed but not used.
    ''' </summary>
    Private Function IsClockwise(ByVal Align As Object, ByVal Loc As CurbReturnEnum, ByVal PC() As Double, ByVal PT() As Double) As Boolean
        Dim STPC, STPT, tol, OffsetPC As Double
        tol = 0.001
        Align.StationOffsetEx(PC(0), PC(1), tol, STPC, OffsetPC)
        Align.StationOffsetEx(PT(0), PT(1), tol, STPT, OffsetPC)

        If Loc = CurbReturnEnum.MainLeftSecondaryLeft Or Loc = CurbReturnEnum.MainLeftSecondaryRight Then
            If STPC > STPT Then
                Return True
            Else
                Return False
            End If
        Else
            If STPC < STPT Then
                Return True
            Else
                Return False
            End If
        End If

    End Function
    ''' <summary>
    ''' Converts a hexadecimal handle string to a database id; for example "2A3" becomes handle 675.
    ''' The False argument means no id is created when the handle is not in db.
    ''' </summary>
    Private Function GetObjectId(ByVal db As Database, ByVal oldHandle As String) As ObjectId
        'Civil3D does not properly return an object id from a handle.
        'This method gives a true objectId.
        Dim currHandle As New Handle(Convert.ToInt64(oldHandle, 16))
        GetObjectId = db.GetObjectId(False, currHandle, 0)

    End Function

    ''' <summary>
    ''' Each alignment is offset by its road width to the curb edge and then again by the radius, so
    ''' the two outer offsets cross at the arc center. The nearest points on the two edges to that
    ''' center are the tangent points. Finally blocks dispose the offset curves and delete the
    ''' temporary polylines. Any error sets fillet to Nothing and is rethrown to Compute.
    ''' </summary>
    Private Sub ComputeFillet(ByRef params As CurbReturnParameters, ByRef fillet As CurveParameters)
        Dim crossingPoint As Object
        Dim ThePrimaryRoadway As IntersectionRoadway = m_PrimaryRoadway
        Dim TheSecondaryRoadway As IntersectionRoadway = m_SecondaryRoadway
        Dim primaryStation, primarySide, off1, align1Width, align1Radius, align2Width, align2Radius, secondaryStation, secondarySide, tol As Double
        Dim pline1, pline2 As Autodesk.AutoCAD.Interop.Common.AcadLWPolyline

        tol = 0.001

        ' Uses the x and y of the first crossing point; the alignments are not extended to meet.
        crossingPoint = ThePrimaryRoadway.Alignment.IntersectWith(TheSecondaryRoadway.Alignment, Autodesk.AutoCAD.Interop.Common.AcExtendOption.acExtendNone)
        ' The offset is discarded here; only the crossing stations are kept.
        ThePrimaryRoadway.Alignment.StationOffsetEx(crossingPoint(0), crossingPoint(1), tol, primaryStation, off1)
        TheSecondaryRoadway.Alignment.StationOffsetEx(crossingPoint(0), crossingPoint(1), tol, secondaryStation, off1)

        pline1 = Nothing
        pline2 = Nothing

        ' Right gives +1 and Left gives -1 for each road. A value outside the four cases leaves
        ' both signs at 0, which makes every offset zero.
        Select Case params.Location
            Case CurbReturnEnum.MainRightSecondaryLeft
                primarySide = 1
                secondarySide = -1
            Case CurbReturnEnum.MainRightSecondaryRight
                primarySide = 1
                secondarySide = 1
            Case CurbReturnEnum.MainLeftSecondaryLeft
                primarySide = -1
                secondarySide = -1
            Case CurbReturnEnum.MainLeftSecondaryRight
                primarySide = -1
                secondarySide = 1
        End Select
        ' Width and radius carry the same sign, so the second offset continues outward on the same
        ' side. Example: on the left of the primary road, width 12 and radius 25 put the edge at
        ' -12 and the center line at -37 from the alignment.
        align1Width = params.PrimaryWidth * primarySide
        align1Radius = params.Radius * primarySide

        align2Width = params.SecondaryWidth * secondarySide
        align2Radius = params.Radius * secondarySide

        Try
            ' These polylines are looked up by handle in the database below and deleted in the
            ' outer Finally.
            pline1 = ThePrimaryRoadway.Alignment.GetLWPolyline
            pline2 = TheSecondaryRoadway.Alignment.GetLWPolyline

            Dim db As Database = HostApplicationServices.WorkingDatabase
            Dim tm As TransactionManager = db.TransactionManager
            Dim trans As Transaction = tm.StartTransaction()
            Dim poly1 As Polyline = Nothing
            Dim poly1off1 As Polyline = Nothing
            Dim poly2 As Polyline = Nothing
            Dim poly2off1 As Polyline = Nothing
            Try

                Dim Handle1, Handle2 As String
                Dim ObjectId1, ObjectId2 As ObjectId
                Dim objs As DBObjectCollection
                Dim Entity1, Entity2 As Polyline
                Handle1 = pline1.Handle
                ' Turns the COM handle into a managed id so the polyline can be opened through the
                ' transaction and offset with the managed API.
                ObjectId1 = GetObjectId(db, Handle1)
                Entity1 = trans.GetObject(ObjectId1, OpenMode.ForRead)
                ' GetOffsetCurves returns new objects outside the database. Item 0 is taken, and
                ' the inner Finally disposes them.
                objs = Entity1.GetOffsetCurves(align1Width)
                poly1 = objs.Item(0)
                objs = poly1.GetOffsetCurves(align1Radius)
                poly1off1 = objs.Item(0)

                Handle2 = pline2.Handle
                ObjectId2 = GetObjectId(db, Handle2)
                Entity2 = trans.GetObject(ObjectId2, OpenMode.ForRead)
                objs = Entity2.GetOffsetCurves(align2Width)
                poly2 = objs.Item(0)
                objs = poly2.GetOffsetCurves(align2Radius)
                poly2off1 = objs.Item(0)
                Dim crossingPoints As New Point3dCollection
                ' Finds intersections lying on both offset curves without extending them. The
                ' first point is used as the arc center.
                poly1off1.IntersectWith(poly2off1, Intersect.OnBothOperands, crossingPoints, 0, 0)

                Dim theintpt As Point3d = crossingPoints.Item(0)
                Dim PC, PT As Point3d

                ' The closest points from the center onto the unextended edge offsets become the
                ' tangent points PC and PT.
                PC = poly1.GetClosestPointTo(theintpt, False)
                PT = poly2.GetClosestPointTo(theintpt, False)


                fillet.Radius = params.Radius
                fillet.PC = PC.ToArray
                fillet.PT = PT.ToArray
                ' PC is stationed on the primary alignment and PT on the secondary, matching the
                ' roads their edges came from.
                ThePrimaryRoadway.Alignment.StationOffsetEx(fillet.PC(0), fillet.PC(1), tol, fillet.PCStation, off1)
                TheSecondaryRoadway.Alignment.StationOffsetEx(fillet.PT(0), fillet.PT(1), tol, fillet.PTStation, off1)
                fillet.Clockwise = IsClockwise(ThePrimaryRoadway.Alignment, params.Location, fillet.PC, fillet.PT)
                fillet.PrimaryStation = primaryStation
                fillet.SecondaryStation = secondaryStation
                ' BySlope example: a profile elevation of 100.00 at the PC station, a parameter of
                ' -0.02 and a width of 12 give 100.00 - 0.24 = 99.76. ByElevation takes the
                ' parameter as the elevation itself.
                If params.PrimaryElevationMethod = ElevationMethodEnum.BySlope Then
                    fillet.StartElevation = ThePrimaryRoadway.Profile.ElevationAt(fillet.PCStation) + params.PrimaryElevationParameter * params.PrimaryWidth
                Else
                    fillet.StartElevation = params.PrimaryElevationParameter
                End If
                If params.SecondaryElevationMethod = ElevationMethodEnum.BySlope Then
                    fillet.EndElevation = TheSecondaryRoadway.Profile.ElevationAt(fillet.PTStation) + params.SecondaryElevationParameter * params.SecondaryWidth
                Else
                    fillet.EndElevation = params.SecondaryElevationParameter
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ' Passed on to the outer handler, which sets the fillet to Nothing.
                Throw
            Finally
                ' Disposes the offset curves and ends the transaction without a commit, since
                ' nothing was written to the database.
                If Not IsNothing(poly1) Then
                    poly1.Dispose()
                End If
                If Not IsNothing(poly1off1) Then
                    poly1off1.Dispose()
                End If
                If Not IsNothing(poly2) Then
                    poly2.Dispose()
                End If
                If Not IsNothing(poly2off1) Then
                    poly2off1.Dispose()
                End If
                trans.Dispose()
            End Try
        Catch ex As System.Exception
            ' Clears the ByRef result so Compute sees no curve, then rethrows to Compute's
            ' handler.
            fillet = Nothing
            Throw ex
        Finally
            ' Runs on success and failure alike, removing the temporary polylines from the
            ' drawing.
            DeletePolyline(pline1)
            DeletePolyline(pline2)
        End Try
    End Sub
    ''' <summary>
    ''' Matches names case-insensitively; any error while iterating is treated as not found.
    ''' </summary>
    Private Function HasAlignment(ByVal alg As Autodesk.AECC.Interop.Land.AeccAlignments, ByVal name As String) As Boolean
        Dim i As Integer
        Dim align As Autodesk.AECC.Interop.Land.AeccAlignment
        Try
            For i = 0 To alg.Count - 1
                align = alg.Item(i)
                If align.Name.ToUpper() = name.ToUpper() Then Return True
            Next i
        Catch ex As System.Exception

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Reuses an alignment with the computed name, clearing its entities, or adds a new one with
    ''' the given layer and styles. It then adds one fixed arc from PC to PT with the stored radius
    ''' and direction. Lookup or add errors are ignored and yield Nothing, which Create turns into a
    ''' failure. An error adding the arc is shown in a message box, and the alignment is still
    ''' returned.
    ''' </summary>
    Private Function CreateAlignment(ByVal alg As Autodesk.AECC.Interop.Land.AeccAlignments, _
                                     ByVal Layer As String, ByVal AlignmentStyle As Object, ByVal AlignmentLabelStyleSet As Object) _
    As Autodesk.AECC.Interop.Land.AeccAlignment

        Dim CurbReturnAlignName As String = ComputeAlignmentName()
        Dim align As AeccAlignment = Nothing
        Try
            If HasAlignment(alg, CurbReturnAlignName) Then
                align = alg.Item(CurbReturnAlignName)
                ' Clearing the geometry lets a rerun replace the previous arc instead of adding to
                ' it.
                align.Entities.RemoveAll()
            Else
                align = alg.Add(CurbReturnAlignName, Layer, AlignmentStyle, AlignmentLabelStyleSet)
            End If
        Catch ex As System.Exception
        End Try
        If IsNothing(align) Then Return align
        Try
            align.Entities.AddFixedCurve6(m_CurveParams.PC, m_CurveParams.PT, m_CurveParams.Radius, m_CurveParams.Clockwise)
        Catch ex As System.Exception
            MsgBox(ex.Message)
        End Try

        ' Updates the alignment so its stations and length reflect the new arc.
        align.Update()

        Return align
    End Function
    ''' <summary>
    ''' Same case-insensitive lookup as HasAlignment, for profiles.
    ''' </summary>
    Private Function HasProfile(ByVal Profiles As Autodesk.AECC.Interop.Land.AeccProfiles, ByVal name As String) As Boolean
        Dim i As Integer
        Dim prof As Autodesk.AECC.Interop.Land.AeccProfile
        Try
            For i = 0 To Profiles.Count - 1
                prof = Profiles.Item(i)
                If prof.Name.ToUpper() = name.ToUpper() Then Return True
            Next i
        Catch ex As System.Exception

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Builds the curb return profile as a straight grade between the two end elevations, plus a
    ''' PVI where the two roads' grades meet when that point falls on the alignment. Most problems
    ''' are only printed to the command line, so a profile is still returned if some PVIs fail.
    ''' </summary>
    Private Function CreateProfile(ByVal align As Autodesk.AECC.Interop.Land.AeccAlignment) As Object

        Dim acadUtil As AcadUtility = Utilities.GetAcadApplication().ActiveDocument.Utility
        Dim Profile As AeccProfile = Nothing
        Dim PVIs As AeccProfilePVIs = Nothing
        Dim PVI As AeccProfilePVI = Nothing
        ' Refreshes the alignment so StartingStation, EndingStation and Length are current before
        ' they are read.
        align.Update()
        'If the profile exists, keep only the PVIs at both ends of the alignment.
        Try
            If HasProfile(align.Profiles, ProfileName) Then
                Profile = align.Profiles.Item(ProfileName)
                PVIs = Profile.PVIs
                Dim i As Short
                ' The upper bound is fixed when the loop starts, and each pass removes the PVI at
                ' index 1, so only the first and last remain. Example: with 5 PVIs the loop runs
                ' three times and leaves 2. With fewer than 3 PVIs the loop does not run.
                For i = 1 To PVIs.Count - 2
                    PVI = Profile.PVIs.Item(1)
                    PVIs.Remove(PVI)
                Next i
            Else
                ' A new profile spans the whole alignment with the "Standard" style.
                Profile = align.Profiles.Add(ProfileName, AeccProfileType.aeccFinishedGrade, "Standard", _
                align.StartingStation(), align.EndingStation(), "0")
                PVIs = Profile.PVIs
            End If
        Catch ex As System.Exception
            ' Passed on, so that Create reports the failure.
            Throw
        End Try
        If IsNothing(Profile) Then Return Profile

        Try
            ' Moves the first PVI to the start station at StartElevation, or adds it when the
            ' profile has none.
            If PVIs.Count > 0 Then
                PVI = PVIs.Item(0)
                PVI.Station = align.StartingStation
                PVI.Elevation = m_CurveParams.StartElevation

            Else
                PVIs.Add(align.StartingStation, _
                m_CurveParams.StartElevation, AeccProfilePVICurveType.aeccPVITangent)
            End If
        Catch ex As System.Exception
            acadUtil.Prompt(vbCrLf & "Error adding/setting first PVI")
        End Try

        ' Re-read so the count reflects the first PVI step.
        PVIs = Profile.PVIs
        Try
            ' Puts the second PVI at the end station and EndElevation, giving a straight grade
            ' from PC to PT.
            If PVIs.Count > 1 Then
                PVI = PVIs.Item(1)
                PVI.Station = align.EndingStation
                PVI.Elevation = m_CurveParams.EndElevation
            Else
                PVIs.Add(align.EndingStation, m_CurveParams.EndElevation, AeccProfilePVICurveType.aeccPVITangent)
            End If
        Catch ex As System.Exception
            acadUtil.Prompt(vbCrLf & "Error adding/setting last PVI." & ex.Message)
        End Try

        ' More than two PVIs here means interior ones survived; the message is only informational.
        If PVIs.Count > 2 Then
            acadUtil.Prompt(vbCrLf & "Error: Too many pvis")
        End If

        Try
            Dim grade1, grade2 As Double
            Dim elv As Double
            Dim sta As Double

            ' Reads the grades of the two roads at the tangent points. If a station sits on a PVI
            ' or outside a profile, SlopeAt throws; only a message is printed and no middle PVI is
            ' added.
            grade1 = SlopeAt(m_PrimaryRoadway.Profile, m_CurveParams.PCStation)
            grade2 = SlopeAt(m_SecondaryRoadway.Profile, m_CurveParams.PTStation)
            ' With this sign, the second term below describes a line ending at EndElevation whose
            ' forward slope equals the secondary road's grade. The first line starts at
            ' StartElevation with grade1.
            grade2 = -grade2
            ' The two grade lines meet unless they are parallel, when grade1 + grade2 is zero.
            If grade1 + grade2 <> 0 Then
                ' Solves StartElevation + grade1*x = EndElevation + grade2*(Length - x) for x.
                ' Example with start station 0: elevations 99.76 and 99.56, length 40, grade1 0.02
                ' and a secondary grade of -0.01 (grade2 0.01) give x = 0.2/0.03 ≈ 6.667. Both
                ' lines reach an elevation of about 99.893 there.
                sta = (m_CurveParams.EndElevation - m_CurveParams.StartElevation + grade2 * align.Length) / (grade1 + grade2)
                elv = m_CurveParams.StartElevation + grade1 * (sta - align.StartingStation)
                ' A meeting point outside the alignment only prints a message, and the profile
                ' stays a single grade.
                If sta < align.StartingStation Or sta > align.EndingStation Then
                    acadUtil.Prompt(vbCrLf & "Grade intersection does not fall on curb return alignment for " & align.Name)
                Else
                    PVIs.Add(sta, elv, AeccProfilePVICurveType.aeccPVITangent)
                End If
            End If
        Catch ex As System.Exception
            acadUtil.Prompt(vbCrLf & ex.Message())
        End Try

        'Return the Profile so layer, styles, and label sets might be set.
        Return Profile
    End Function
End Class
