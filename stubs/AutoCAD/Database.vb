' Stand-in for the AutoCAD host (Autodesk.AutoCAD.DatabaseServices): a drawing database that holds
' its objects by handle, its transactions, cloning between databases, and the drawing file: a plain
' XML text (one element per object, references by hexadecimal handle) written by SaveAs and read by
' ReadDwgFile.
Imports System.Globalization
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
        ForNotify = 2
    End Enum

    Public Enum DuplicateRecordCloning
        NotApplicable = 0
        Ignore = 1
        Replace = 2
        XrefMangleName = 3
        MangleName = 4
    End Enum

    Public Enum DwgVersion
        AC1021 = 27
    End Enum

    Public Structure Handle
        Public ReadOnly Property Value As Long
        Public Sub New(ByVal value As Long)
            Me.Value = value
        End Sub
        Public Shared Operator =(ByVal a As Handle, ByVal b As Handle) As Boolean
            Return a.Value = b.Value
        End Operator
        Public Shared Operator <>(ByVal a As Handle, ByVal b As Handle) As Boolean
            Return a.Value <> b.Value
        End Operator
        Public Overrides Function ToString() As String
            Return Value.ToString("X")
        End Function
    End Structure

    Public Structure ObjectId
        Friend ReadOnly m_Db As Database
        Friend ReadOnly m_Handle As Long
        Friend Sub New(ByVal db As Database, ByVal handle As Long)
            m_Db = db : m_Handle = handle
        End Sub
        Public Shared ReadOnly Property Null As ObjectId
            Get
                Return New ObjectId
            End Get
        End Property
        Public ReadOnly Property Handle As Handle
            Get
                Return New Handle(m_Handle)
            End Get
        End Property
        Public ReadOnly Property Database As Database
            Get
                Return m_Db
            End Get
        End Property
        ''' <summary>The legacy id; here the handle's value, unique within a drawing.</summary>
        Public ReadOnly Property OldId As Long
            Get
                Return m_Handle
            End Get
        End Property
        Public ReadOnly Property IsNull As Boolean
            Get
                Return m_Db Is Nothing
            End Get
        End Property
        Friend Function Open() As DBObject
            If m_Db Is Nothing Then Return Nothing
            Return m_Db.Find(m_Handle)
        End Function
        Public Shared Operator =(ByVal a As ObjectId, ByVal b As ObjectId) As Boolean
            Return a.m_Db Is b.m_Db AndAlso a.m_Handle = b.m_Handle
        End Operator
        Public Shared Operator <>(ByVal a As ObjectId, ByVal b As ObjectId) As Boolean
            Return Not a = b
        End Operator
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return TypeOf obj Is ObjectId AndAlso Me = CType(obj, ObjectId)
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return m_Handle.GetHashCode()
        End Function
    End Structure

    Public Class ObjectIdCollection
        Inherits List(Of ObjectId)
    End Class

    Public Class IdPair
        Public ReadOnly Property Key As ObjectId
        Public ReadOnly Property Value As ObjectId
        Friend Sub New(ByVal key As ObjectId, ByVal value As ObjectId)
            Me.Key = key : Me.Value = value
        End Sub
    End Class

    Public Class IdMapping
        Private ReadOnly m_Pairs As New Dictionary(Of ObjectId, IdPair)
        Default Public ReadOnly Property Item(ByVal key As ObjectId) As IdPair
            Get
                Return m_Pairs(key)
            End Get
        End Property
        Friend Sub Add(ByVal pair As IdPair)
            m_Pairs(pair.Key) = pair
        End Sub
    End Class

    Public Class DBObjectCollection
        Inherits List(Of DBObject)
    End Class

    ''' <summary>Any object a drawing holds. Subclasses write and read their own data as XML.</summary>
    Public MustInherit Class DBObject
        Implements IDisposable
        Friend m_Db As Database
        Friend m_Handle As Long
        Friend m_Owner As Long
        Friend m_Erased As Boolean

        Public ReadOnly Property ObjectId As ObjectId
            Get
                If m_Db Is Nothing Then Return ObjectId.Null
                Return New ObjectId(m_Db, m_Handle)
            End Get
        End Property
        Public ReadOnly Property OwnerId As ObjectId
            Get
                If m_Db Is Nothing OrElse m_Owner = 0 Then Return ObjectId.Null
                Return New ObjectId(m_Db, m_Owner)
            End Get
        End Property
        Public ReadOnly Property Handle As Handle
            Get
                Return New Handle(m_Handle)
            End Get
        End Property
        Public ReadOnly Property Database As Database
            Get
                Return m_Db
            End Get
        End Property
        Public ReadOnly Property IsErased As Boolean
            Get
                Return m_Erased
            End Get
        End Property
        ''' <summary>
        ''' Only sets the flag here. AutoCAD also requires the object to be open for write and
        ''' throws eNotOpenForWrite otherwise; this stub makes no such check.
        ''' </summary>
        Public Sub [Erase]()
            m_Erased = True
        End Sub
        ''' <summary>
        ''' The body is empty in this stub because open modes are not tracked. In AutoCAD this
        ''' upgrades an object opened for read so that it is open for write.
        ''' </summary>
        Public Sub UpgradeOpen()
        End Sub
        ''' <summary>This object and the other one exchange their ids and handles.</summary>
        Public Sub SwapIdWith(ByVal otherId As ObjectId, ByVal swapXdata As Boolean, ByVal swapExtDicts As Boolean)
            ' swapXdata and swapExtDicts are never read here. AutoCAD also exchanges the xdata and
            ' extension dictionaries when they are true.
            Dim other As DBObject = otherId.Open()
            If other Is Nothing OrElse other.m_Db IsNot m_Db Then Throw New Runtime.Exception(ErrorStatus.WrongDatabase)
            Dim h As Long = m_Handle
            m_Handle = other.m_Handle
            other.m_Handle = h
            m_Db.m_Objects(m_Handle) = Me
            m_Db.m_Objects(other.m_Handle) = other
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Friend Overridable Sub WriteTo(ByVal e As XElement)
        End Sub
        Friend Overridable Sub ReadFrom(ByVal e As XElement)
        End Sub

        ''' <summary>The live objects of type T that this object owns, in handle order.</summary>
        Friend Function Children(Of T As DBObject)() As List(Of T)
            If m_Db Is Nothing Then Return New List(Of T)
            Return m_Db.m_Objects.Values.OfType(Of T)().Where(Function(o) o.m_Owner = m_Handle AndAlso Not o.m_Erased).ToList()
        End Function

        Friend Function Resolve(ByVal handle As Long) As DBObject
            If m_Db Is Nothing OrElse handle = 0 Then Return Nothing
            Return m_Db.Find(handle)
        End Function
    End Class

    Public MustInherit Class Entity
        Inherits DBObject
    End Class

    Public Class Database
        Implements IDisposable
        Friend ReadOnly m_Objects As New SortedDictionary(Of Long, DBObject)
        Friend m_NextHandle As Long = 1
        Private m_BlockTable, m_Nod As Long
        Private ReadOnly m_TransactionManager As TransactionManager
        ''' <summary>The drawing file read by ReadDwgFile, kept open until CloseInput or Dispose.</summary>
        Private m_InputFile As String

        Public Sub New(ByVal buildDefaultDrawing As Boolean, ByVal noDocument As Boolean)
            m_TransactionManager = New TransactionManager(Me)
            ' Only a block table with model space and a named objects dictionary are built.
            ' AutoCAD's default drawing also holds paper space and the other symbol tables.
            If buildDefaultDrawing Then
                m_BlockTable = AddObject(New BlockTable, 0).m_Handle
                Dim ms As New BlockTableRecord With {.Name = BlockTableRecord.ModelSpace}
                AddObject(ms, m_BlockTable)
                m_Nod = AddObject(New DBDictionary, 0).m_Handle
            End If
        End Sub

        Public ReadOnly Property BlockTableId As ObjectId
            Get
                Return New ObjectId(Me, m_BlockTable)
            End Get
        End Property
        Public ReadOnly Property NamedObjectsDictionaryId As ObjectId
            Get
                Return New ObjectId(Me, m_Nod)
            End Get
        End Property
        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return m_TransactionManager
            End Get
        End Property

        ''' <summary>ObjectId.Null when no object has the handle.</summary>
        Public Function GetObjectId(ByVal createIfNotFound As Boolean, ByVal objHandle As Handle, ByVal identifier As Integer) As ObjectId
            ' createIfNotFound and identifier are ignored, so a handle with no object gives
            ' ObjectId.Null. In AutoCAD, createIfNotFound makes a new id for that handle.
            If m_Objects.ContainsKey(objHandle.Value) Then Return New ObjectId(Me, objHandle.Value)
            Return ObjectId.Null
        End Function

        ''' <summary>Clones each object into the owner's database, under the owner.</summary>
        Public Sub WblockCloneObjects(ByVal identifiers As ObjectIdCollection, ByVal id As ObjectId, ByVal mapping As IdMapping, ByVal cloning As DuplicateRecordCloning, ByVal deferTranslation As Boolean)
            ' Each source object is copied on its own through WriteTo and ReadFrom, so the objects
            ' it owns, such as attribute references, are not cloned, and cloning and
            ' deferTranslation are ignored. AutoCAD's clone takes owned objects along and applies
            ' the duplicate-record rule.
            For Each srcId As ObjectId In identifiers
                Dim src As DBObject = srcId.Open()
                If src Is Nothing Then Throw New Runtime.Exception(ErrorStatus.NullObjectId)
                Dim e As New XElement("o")
                src.WriteTo(e)
                Dim clone As DBObject = CType(Activator.CreateInstance(src.GetType(), True), DBObject)
                clone.ReadFrom(e)
                id.Database.AddObject(clone, id.m_Handle)
                mapping.Add(New IdPair(srcId, clone.ObjectId))
            Next
        End Sub

        ''' <summary>Refuses the file that this database still holds open as its input.</summary>
        Public Sub SaveAs(ByVal fileName As String, ByVal version As DwgVersion)
            If m_InputFile = System.IO.Path.GetFullPath(fileName) Then Throw New Runtime.Exception(ErrorStatus.FileSharingViolation, fileName)
            Dim root As New XElement("Drawing",
                New XAttribute("blockTable", m_BlockTable.ToString("X")),
                New XAttribute("namedObjects", m_Nod.ToString("X")),
                New XAttribute("nextHandle", m_NextHandle.ToString("X")))
            For Each o As DBObject In m_Objects.Values
                If o.m_Erased Then Continue For
                Dim e As New XElement(o.GetType().Name, New XAttribute("handle", o.m_Handle.ToString("X")))
                If o.m_Owner <> 0 Then e.Add(New XAttribute("owner", o.m_Owner.ToString("X")))
                o.WriteTo(e)
                root.Add(e)
            Next
            root.Save(fileName)
        End Sub

        ''' <summary>The kinds of drawing object, by the element name the file gives them.</summary>
        Private Shared ReadOnly m_ObjectTypes As Dictionary(Of String, Type) =
            GetType(DBObject).Assembly.GetTypes().Where(Function(x) GetType(DBObject).IsAssignableFrom(x) AndAlso Not x.IsAbstract).ToDictionary(Function(x) x.Name)

        Public Sub ReadDwgFile(ByVal fileName As String, ByVal mode As System.IO.FileShare, ByVal allowCPConversion As Boolean, ByVal password As String)
            If Not System.IO.File.Exists(fileName) Then Throw New Runtime.Exception(ErrorStatus.FileNotFound, fileName)
            ' Only the path is kept and the file is not locked, so mode has no effect, and
            ' password and allowCPConversion are ignored. AutoCAD holds the file open with the
            ' given sharing until CloseInput.
            Dim root As XElement = XElement.Load(fileName)
            m_InputFile = System.IO.Path.GetFullPath(fileName)
            m_Objects.Clear()
            m_BlockTable = Long.Parse(root.Attribute("blockTable").Value, NumberStyles.HexNumber)
            m_Nod = Long.Parse(root.Attribute("namedObjects").Value, NumberStyles.HexNumber)
            For Each e As XElement In root.Elements()
                Dim o As DBObject = CType(Activator.CreateInstance(m_ObjectTypes(e.Name.LocalName), True), DBObject)
                o.m_Db = Me
                o.m_Handle = Long.Parse(e.Attribute("handle").Value, NumberStyles.HexNumber)
                o.m_Owner = Long.Parse(Geo.Attr(e, "owner", "0"), NumberStyles.HexNumber)
                o.ReadFrom(e)
                m_Objects(o.m_Handle) = o
            Next
            m_NextHandle = Math.Max(Long.Parse(Geo.Attr(root, "nextHandle", "1"), NumberStyles.HexNumber), If(m_Objects.Count = 0, 1, m_Objects.Keys.Max() + 1))
        End Sub

        ''' <summary>Closes the input file (ReadDwgFile has already read the whole drawing).</summary>
        Public Sub CloseInput(ByVal closeFile As Boolean)
            If closeFile Then m_InputFile = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            m_InputFile = Nothing
        End Sub

        ''' <summary>Gives the object the next handle and makes it part of this drawing.</summary>
        Friend Function AddObject(ByVal o As DBObject, ByVal owner As Long) As DBObject
            o.m_Db = Me
            o.m_Handle = m_NextHandle
            o.m_Owner = owner
            m_NextHandle += 1
            m_Objects(o.m_Handle) = o
            Return o
        End Function

        Friend Sub RemoveObject(ByVal o As DBObject)
            If o.m_Db Is Me AndAlso m_Objects.ContainsKey(o.m_Handle) AndAlso m_Objects(o.m_Handle) Is o Then m_Objects.Remove(o.m_Handle)
            o.m_Db = Nothing
        End Sub

        Friend Function Find(ByVal handle As Long) As DBObject
            Dim o As DBObject = Nothing
            m_Objects.TryGetValue(handle, o)
            Return o
        End Function

        Friend Function AllOf(Of T As DBObject)() As List(Of T)
            Return m_Objects.Values.OfType(Of T)().Where(Function(o) Not o.m_Erased).ToList()
        End Function
    End Class

    Public Class TransactionManager
        Private ReadOnly m_Db As Database
        Friend ReadOnly m_Open As New List(Of Transaction)
        Friend Sub New(ByVal db As Database)
            m_Db = db
        End Sub
        Public Function StartTransaction() As Transaction
            Dim t As New Transaction(Me)
            m_Open.Add(t)
            Return t
        End Function
        Public ReadOnly Property TopTransaction As Transaction
            Get
                Return If(m_Open.Count = 0, Nothing, m_Open(m_Open.Count - 1))
            End Get
        End Property
        ''' <summary>
        ''' This works here with no transaction started and ignores mode. AutoCAD's
        ''' TransactionManager.GetObject throws eNoActiveTransactions when no transaction is active.
        ''' </summary>
        Public Function GetObject(ByVal id As ObjectId, ByVal mode As OpenMode, Optional ByVal openErased As Boolean = False) As DBObject
            Return Transaction.OpenObject(id, openErased)
        End Function
        Public Sub AddNewlyCreatedDBObject(ByVal obj As DBObject, ByVal add As Boolean)
            TopTransaction.AddNewlyCreatedDBObject(obj, add)
        End Sub
    End Class

    ''' <summary>Objects added in a transaction that ends without Commit are dropped again.</summary>
    Public Class Transaction
        Implements IDisposable
        Private ReadOnly m_Manager As TransactionManager
        Private ReadOnly m_Added As New List(Of DBObject)
        Private m_Ended As Boolean
        Friend Sub New(ByVal manager As TransactionManager)
            m_Manager = manager
        End Sub

        Friend Shared Function OpenObject(ByVal id As ObjectId, ByVal openErased As Boolean) As DBObject
            Dim o As DBObject = id.Open()
            If o Is Nothing Then Throw New Runtime.Exception(ErrorStatus.NullObjectId, "Object not found")
            If o.m_Erased AndAlso Not openErased Then Throw New Runtime.Exception(ErrorStatus.WasErased, "Object was erased")
            Return o
        End Function

        ''' <summary>
        ''' mode and forceOpenOnLockedLayer are never read here. AutoCAD opens the object in the
        ''' requested mode and refuses write access on a locked layer unless forced.
        ''' </summary>
        Public Function GetObject(ByVal id As ObjectId, ByVal mode As OpenMode, Optional ByVal openErased As Boolean = False, Optional ByVal forceOpenOnLockedLayer As Boolean = False) As DBObject
            Return OpenObject(id, openErased)
        End Function
        Public Sub AddNewlyCreatedDBObject(ByVal obj As DBObject, ByVal add As Boolean)
            If add Then m_Added.Add(obj)
        End Sub
        Public Sub Commit()
            Finish()
            Dim parent As Transaction = m_Manager.TopTransaction
            If parent IsNot Nothing Then parent.m_Added.AddRange(m_Added)
        End Sub
        Public Sub Abort()
            ' Only the objects added in this transaction are removed; changes to existing objects,
            ' such as property values or Erase flags, stay. AutoCAD rolls back every change made
            ' within the transaction.
            Finish()
            For Each o As DBObject In m_Added
                If o.m_Db IsNot Nothing Then o.m_Db.RemoveObject(o)
            Next
        End Sub
        Private Sub Finish()
            m_Ended = True
            m_Manager.m_Open.Remove(Me)
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            If Not m_Ended Then Abort()
        End Sub
    End Class

    Public NotInheritable Class HostApplicationServices
        Private Shared m_Working As Database
        Private Shared ReadOnly m_Current As New HostApplicationServices

        ''' <summary>The active document's database unless set otherwise.</summary>
        Public Shared Property WorkingDatabase As Database
            Get
                If m_Working IsNot Nothing Then Return m_Working
                Dim doc = ApplicationServices.Application.DocumentManager.MdiActiveDocument
                Return If(doc Is Nothing, Nothing, doc.Database)
            End Get
            Set(ByVal value As Database)
                m_Working = value
            End Set
        End Property

        Public Shared ReadOnly Property Current As HostApplicationServices
            Get
                Return m_Current
            End Get
        End Property

        ''' <summary>From the ACAD_ROAMABLE_ROOT setting (an environment variable), ending in a separator.</summary>
        Public ReadOnly Property RoamableRootFolder As String
            Get
                Dim folder As String = If(Environment.GetEnvironmentVariable("ACAD_ROAMABLE_ROOT"), "")
                If folder <> "" AndAlso Not folder.EndsWith(IO.Path.DirectorySeparatorChar) Then folder &= IO.Path.DirectorySeparatorChar
                Return folder
            End Get
        End Property
    End Class

End Namespace
