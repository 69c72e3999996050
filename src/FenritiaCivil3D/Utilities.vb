' Reaches the Civil 3D COM application objects from AutoCAD and clones database objects within or
' between drawings. GetAeccApplication fetches the land application by ProgID from AutoCAD's COM
' application and initializes it, and the roadway and pipe applications are then requested from
' that object. The WblockObject overloads build on one another: a handle becomes an ObjectId, the
' id is cloned into an owner with WblockCloneObjects, and the file versions create or read a
' drawing, clone into it and save it. The copy and replace helpers parse a COM object's
' hexadecimal Handle string. Replacing clones the source into the target's owner, swaps ids so
' that the clone takes the target's place, and erases the old target.
Imports Autodesk.AutoCAD.DatabaseServices
Partial Public Class Utilities
    ''' <summary>
    ''' These ProgIDs are passed to GetInterfaceObject to obtain the Civil 3D land, roadway and pipe
    ''' COM applications.
    ''' </summary>
    Public Const Civil3DProgID As String = "AeccXUiLand.AeccApplication.4.0"
    Public Const RoadwayProgID As String = "AeccXUiRoadway.AeccRoadwayApplication.4.0"
    Public Const PipeProgID As String = "AeccXUiPipe.AeccPipeApplication.4.0"

    Public Shared Function GetAcadApplication() As Object
        Return Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
    End Function

    Public Shared Function GetAeccApplication() As Object
        Dim acadApp As Autodesk.AutoCAD.Interop.AcadApplication = GetAcadApplication()
        Return GetAeccApplication(acadApp)
    End Function

    ''' <summary>
    ''' Each call repeats the lookup and runs Init with the AutoCAD application before returning the
    ''' object.
    ''' </summary>
    Public Shared Function GetAeccApplication(ByVal AcadApp As Object) As Object
        Dim aeccApp As Autodesk.AECC.Interop.UiLand.IAeccApplication
        aeccApp = AcadApp.GetInterfaceObject(Civil3DProgID)
        aeccApp.Init(AcadApp)
        Return aeccApp
    End Function

    Public Shared Function GetRoadwayApplication() As Object
        Dim aeccApp As Autodesk.AECC.Interop.UiLand.AeccApplication = GetAeccApplication()
        Dim aeccObj As Object = aeccApp
        ' aeccObj holds the same object typed as Object, so GetInterfaceObject is called
        ' late-bound.
        Return aeccObj.GetInterfaceObject(RoadwayProgID)
    End Function

    Public Shared Function GetPipeApplication() As Object
        Dim aeccApp As Autodesk.AECC.Interop.UiLand.AeccApplication = GetAeccApplication()
        Return GetPipeApplication(aeccApp)
    End Function

    Public Shared Function GetPipeApplication(ByVal AeccApp As Object) As Object
        Dim pipeApp As Autodesk.AECC.Interop.UiPipe.AeccPipeApplication
        pipeApp = AeccApp.GetInterfaceObject(PipeProgID)
        Return pipeApp
    End Function

    ''' <summary>
    ''' Shifts high into the upper 32 bits and ORs in low: low 5 with high 1 gives 4294967296 + 5 =
    ''' 4294967301. A negative low has all its upper bits set, which masks high.
    ''' </summary>
    Public Shared Function ToLong(ByVal low As Long, ByVal high As Long) As Long
        Dim highPart As Long
        highPart = high << 32
        Return low Or highPart
    End Function

    Public Shared Function CreateHandle(ByVal low As Long, ByVal high As Long) As Handle
        Dim value As Long = ToLong(low, high)
        Return New Handle(value)
    End Function

    Public Shared Function WblockObject(ByVal srcId As ObjectId, ByVal ownerId As ObjectId, Optional ByVal drc As DuplicateRecordCloning = DuplicateRecordCloning.Replace) As ObjectId
        Dim ids As New ObjectIdCollection()
        ids.Add(srcId)
        Dim mapping As New IdMapping()
        srcId.Database.WblockCloneObjects(ids, ownerId, mapping, drc, False)
        ' The IdMapping pairs each source id with its clone, so looking up srcId gives the new
        ' object's id in the owner's database.
        Return mapping(srcId).Value
    End Function

    Public Shared Function WblockObject(ByVal db As Database, ByVal hdl As Handle, ByVal ownerId As ObjectId, Optional ByVal drc As DuplicateRecordCloning = DuplicateRecordCloning.Replace) As ObjectId
        ' GetObjectId is called without creating an id, so an unknown handle yields Null and the
        ' exception below.
        Dim id As ObjectId = db.GetObjectId(False, hdl, 0)
        If id = ObjectId.Null Then
            Throw New Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.DeletedEntry, "Object not found")
        End If
        Return WblockObject(id, ownerId, drc)
    End Function

    Public Shared Function WblockObject(ByVal dwgpath As String, ByVal srcdb As Database, ByVal hdl As Handle, Optional ByVal drc As DuplicateRecordCloning = DuplicateRecordCloning.Replace) As Handle
        ' Builds a new default drawing with no document and writes it to dwgpath before cloning,
        ' replacing any file already there.
        Dim targetDb As New Database(True, True)
        targetDb.SaveAs(dwgpath, DwgVersion.AC1021)
        Dim newHandle As Handle
        Dim newId As ObjectId
        Dim tr As Transaction = targetDb.TransactionManager.StartTransaction()
        newId = ObjectId.Null
        Try
            Dim bt As BlockTable = tr.GetObject(targetDb.BlockTableId, OpenMode.ForRead)
            Dim msId As ObjectId = bt(BlockTableRecord.ModelSpace)
            ' The clone goes into the new drawing's model space. The drawing is saved again after
            ' the commit so that the file holds the clone, and the returned handle is the clone's
            ' handle in that file.
            newId = WblockObject(srcdb, hdl, msId, drc)
            tr.Commit()
            targetDb.SaveAs(dwgpath, DwgVersion.AC1021)
            newHandle = newId.Handle
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Throw ex
        Finally
            ' The transaction and the drawing are disposed whether or not the clone succeeded.
            tr.Dispose()
            targetDb.Dispose()
        End Try
        Return newHandle
    End Function

    ''' <summary>
    ''' Replaces targetobj with a clone of srcobj, both in the open drawing; the clone keeps
    ''' targetobj's id and handle.
    ''' </summary>
    Public Shared Sub CopyProfile(ByVal srcobj As Object, ByVal targetobj As Object)
        CopyObject(srcobj, targetobj)
    End Sub

    Public Shared Sub ReplaceProfile(ByVal targetdwg As String, ByVal srcobj As Object, ByVal targetHandle As Handle)
        ' srcobj.Handle is a hexadecimal string, so "2A3" gives handle 675. These arguments match
        ' the WblockObject overload that takes both a source and a target handle, which replaces
        ' the target in the existing file.
        WblockObject(targetdwg, HostApplicationServices.WorkingDatabase, New Handle(Convert.ToInt64(srcobj.Handle, 16)), targetHandle)
    End Sub

    Public Shared Sub CopyAlignment(ByVal srcobj As Object, ByVal targetobj As Object)
        ' Performs the same in-drawing replacement as CopyProfile.
        CopyObject(srcobj, targetobj)
    End Sub

    Public Shared Sub ReplaceAlignment(ByVal targetdwg As String, ByVal srcobj As Object, ByVal targetHandle As Handle)
        ' Performs the same file replacement as ReplaceProfile, here for an alignment.
        WblockObject(targetdwg, HostApplicationServices.WorkingDatabase, New Handle(Convert.ToInt64(srcobj.Handle, 16)), targetHandle)
    End Sub

    ''' <summary>
    ''' As the drawing-file WblockObject below, within the open drawing: the clone swaps ids with
    ''' the target, which is then erased.
    ''' </summary>
    Private Shared Sub CopyObject(ByVal srcobj As Object, ByVal targetobj As Object)
        Dim db As Database = HostApplicationServices.WorkingDatabase
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            ' The target's hexadecimal handle is turned into its id in the working database,
            ' without creating an id.
            Dim targetId As ObjectId = db.GetObjectId(False, New Handle(Convert.ToInt64(targetobj.Handle, 16)), 0)
            Dim target As DBObject = tr.GetObject(targetId, OpenMode.ForWrite)
            ' The clone is placed under the target's owner, so it lands in the same container as
            ' the object it replaces.
            Dim newId As ObjectId = WblockObject(db, New Handle(Convert.ToInt64(srcobj.Handle, 16)), target.OwnerId)
            ' The arguments swap extension dictionaries along with the ids but not xdata.
            ' Afterwards the object that is erased is the one now under the clone's former id.
            target.SwapIdWith(newId, False, True)
            target.Erase()
            tr.Commit()
        End Using
    End Sub

    Public Shared Sub WblockObject(ByVal dwgpath As String, ByVal srcdb As Database, ByVal sourceHandle As Handle, ByVal targetHandle As Handle, Optional ByVal drc As DuplicateRecordCloning = DuplicateRecordCloning.Replace)
        ' An empty database with no document, which is then filled from the file at dwgpath.
        Dim targetDb As New Database(False, True)
        targetDb.ReadDwgFile(dwgpath, System.IO.FileShare.ReadWrite, True, Nothing)
        Dim tr As Transaction = targetDb.TransactionManager.StartTransaction()
        Try
            Dim bt As BlockTable = tr.GetObject(targetDb.BlockTableId, OpenMode.ForRead)
            Dim ownerId, newId As ObjectId
            Dim targetObj As DBObject
            ' The target is found by its handle within the file's database; GetObjectId does not
            ' create an id for an unknown handle.
            Dim targetId As ObjectId = targetDb.GetObjectId(False, targetHandle, 0)
            ' forceOpenOnLockedLayer is True, so a target on a locked layer can still be opened;
            ' openErased is False, so an erased target is not.
            targetObj = tr.GetObject(targetId, OpenMode.ForWrite, False, True)
            ownerId = targetObj.OwnerId
            ' The source is cloned from srcdb into the target's owner inside the file's database.
            newId = WblockObject(srcdb, sourceHandle, ownerId, drc)
            ' After the swap, the clone holds the target's id and handle in the file, and the
            ' object erased next holds the old data.
            targetObj.SwapIdWith(newId, False, True)
            targetObj.Erase()
            tr.Commit()
            ' The drawing is read in whole and its file closed, so that it can be saved over.
            targetDb.CloseInput(True)
            targetDb.SaveAs(dwgpath, DwgVersion.AC1021)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Throw ex
        Finally
            ' The transaction and the database are disposed whether or not the replacement
            ' succeeded.
            tr.Dispose()
            targetDb.Dispose()
        End Try
    End Sub
End Class
