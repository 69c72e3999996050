' Holds one shortcut entry: the path of a source file, the type and name of an object in it, the
' object's handle, a numeric file id and a parent handle, plus display settings and integer "use"
' flags. An instance is either built from those values by the second constructor or read from XML
' by Load. Save writes the same nested elements and attributes that Load reads, in the same order.
' Handles are kept as two signed 32-bit halves, which is the form the XML holds. Fields that are
' not loaded keep the values from SetDefaults.
Imports System.Xml
Imports Autodesk.AutoCAD.DatabaseServices


Namespace Projects


Public Class DataShortcut


#Region "Class Constants"

    ' Civil3D Object Type Names
    Public Const SurfaceTypeName As String = "AeccDbSurfaceTin"
    Public Const AlignmentTypeName As String = "AeccDbAlignment"
    Public Const ProfileTypeName As String = "AeccDbVAlignment"
    Public Const PipeNetworkTypeName As String = "AeccDbNetwork"

#End Region


#Region "Class Members"

    ''' <summary>
    ''' Set to True only at the end of a successful Load; a newly constructed shortcut, even one
    ''' from the full constructor, reports False.
    ''' </summary>
    Private m_IsValid As Boolean
    Private m_ShortcutName As String
    Private m_FileName As String
    Private m_ObjectType As String
    ''' <summary>
    ''' Each m_Use field is the integer read from, and written to, the use attribute beside its
    ''' value; within this class it is only carried through.
    ''' </summary>
    Private m_UseType As Integer
    Private m_ObjectName As String
    Private m_UseName As Integer
    Private m_Version As Integer
    Private m_UseVersion As Integer
    ''' <summary>
    ''' The low and high 32 bits of the handle, each stored as a signed Integer, exactly as in the
    ''' handleLow and handleHigh attributes.
    ''' </summary>
    Private m_HandleLow As Integer
    Private m_HandleHigh As Integer
    Private m_UseHandle As Integer

    Private m_Layer As String
    Private m_UseLayer As Integer
    Private m_Color As String
    Private m_UseColor As Integer
    Private m_LineType As String
    Private m_UseLineType As Integer
    Private m_LineWeight As String
    Private m_UseLineWeight As Integer

    Private m_FileId As Long
    Private m_Description As String
    Private m_ParentHandleHigh As Integer
    Private m_ParentHandleLow As Integer

#End Region


#Region "Class Construction"

    Public Sub New()
        SetDefaults()
    End Sub

    ''' <summary>
    ''' The slashes in vaultpath become backslashes before ShortcutName is built, so
    ''' "Proj/Surfaces/A.dwg" with object "EG" gives "Proj\Surfaces\A.dwg:EG". That lets
    ''' DataShortcutList.GetDirectoryStructure split the path on backslashes.
    ''' </summary>
    Public Sub New( _
        ByVal vaultpath As String, _
        ByVal name As String, _
        ByVal objType As String, ByVal hdl As Handle, ByVal fId As Long, ByVal parentHandle As Handle)

        SetDefaults()

        m_FileName = vaultpath.Replace("/", "\")
        m_ObjectName = name
        ' Must come after m_FileName and m_ObjectName are assigned, since the name is built from
        ' both.
        ComputeShortcutName()
        m_ObjectType = objType

        Me.ObjectHandle = hdl
        m_FileId = fId
        Me.ParentHandle = parentHandle

    End Sub

#End Region


#Region "Class Instance Properties"

    Public ReadOnly Property IsValid() As Boolean
        Get
            Return m_IsValid
        End Get
    End Property

    ' The name of the shortcut
    Public ReadOnly Property ShortcutName() As String
        Get
            Return m_ShortcutName
        End Get
    End Property

    ''' <summary>
    ''' Within this class only the constructor calls this. Setting ObjectName later leaves
    ''' ShortcutName unchanged, and Load takes the name from the file as it stands.
    ''' </summary>
    Protected Sub ComputeShortcutName()
        m_ShortcutName = Me.FileName & ":" & Me.ObjectName
    End Sub

    ' Vault location for the file containing the object
    Public ReadOnly Property FileName() As String
        Get
            Return m_FileName
        End Get
    End Property

    ' The type of the Civil3D object
    Public ReadOnly Property ObjectType() As String
        Get
            Return m_ObjectType
        End Get
    End Property

    ' The name of the Civil3D object
    Public Property ObjectName() As String
        Get
            Return m_ObjectName
        End Get
        Set(ByVal value As String)
            m_ObjectName = value
        End Set
    End Property

    ' The AutoCAD database handle for the object. Unique 
    ' identifiers for all objects within a database
    Public Property ObjectHandle() As Handle
        Get
            ' The low half is read as unsigned, so its sign bit does not spill into the high half.
            Return Utilities.CreateHandle(m_HandleLow And &HFFFFFFFFL, m_HandleHigh)
        End Get
        Set(ByVal value As Handle)
            ' Shifting the 64-bit value right by 32 always leaves a number that fits an Integer,
            ' so this conversion can't overflow.
            m_HandleHigh = CInt(value.Value >> 32)
            ' Shifting left and then arithmetically right by 32 keeps the low 32 bits as a signed
            ' value. For handle &H180000001, the high half becomes 1 and the low half -2147483647,
            ' which the getter masks back to &H80000001.
            Dim l As Long = value.Value << 32
            m_HandleLow = CInt(l >> 32)
        End Set
    End Property

    ' The EPM(?) database id
    Public ReadOnly Property FileId() As Long
        Get
            Return m_FileId
        End Get
    End Property

    Public Property ParentHandle() As Handle
        Get
            Return Utilities.CreateHandle(m_ParentHandleLow And &HFFFFFFFFL, m_ParentHandleHigh)
        End Get
        Set(ByVal value As Handle)
            ' Splits the handle the same way as ObjectHandle, but into the parent handle fields.
            m_ParentHandleHigh = CInt(value.Value >> 32)
            Dim l As Long = value.Value << 32
            m_ParentHandleLow = CInt(l >> 32)
        End Set
    End Property

#End Region


#Region "Class Methods"

    ''' <summary>
    ''' Reads one Shortcut element in the layout Save writes. The reader must stand on the Shortcut
    ''' start tag, and each element must follow the previous one with no node in between, because
    ''' attributes are read from the current node before ReadStartElement moves on. A missing or
    ''' non-numeric attribute throws, leaving IsValid False and some fields already changed. On
    ''' success the reader stands just past the closing Shortcut tag.
    ''' </summary>
    Public Sub Load(ByVal reader As XmlReader)

        m_IsValid = False

        m_ShortcutName = reader.GetAttribute("name")
        reader.ReadStartElement("Shortcut")

        reader.ReadStartElement("Criteria")
        m_FileName = reader.GetAttribute("name")
        ' File, Object, DisplayProperties and Vault are written as empty elements, so each
        ' ReadStartElement steps over the whole element.
        reader.ReadStartElement("File")

        m_ObjectType = reader.GetAttribute("type")
        m_UseType = Integer.Parse(reader.GetAttribute("useType"))
        m_ObjectName = reader.GetAttribute("name")
        m_UseName = Integer.Parse(reader.GetAttribute("useName"))
        m_Version = Integer.Parse(reader.GetAttribute("version"))
        m_UseVersion = Integer.Parse(reader.GetAttribute("useVersion"))
        m_HandleLow = Integer.Parse(reader.GetAttribute("handleLow"))
        m_HandleHigh = Integer.Parse(reader.GetAttribute("handleHigh"))
        m_UseHandle = Integer.Parse(reader.GetAttribute("useHandle"))
        reader.ReadStartElement("Object")

        m_Layer = reader.GetAttribute("layer")
        m_UseLayer = Integer.Parse(reader.GetAttribute("useLayer"))
        ' Passing the color through Integer.Parse normalizes the text, so "007" is stored as "7",
        ' and a non-numeric color throws.
        m_Color = CStr(Integer.Parse(reader.GetAttribute("color")))
        m_UseColor = Integer.Parse(reader.GetAttribute("useColor"))
        m_LineType = reader.GetAttribute("lineType")
        m_UseLineType = Integer.Parse(reader.GetAttribute("useLineType"))
        m_LineWeight = CStr(Integer.Parse(reader.GetAttribute("lineWeight")))
        m_UseLineWeight = Integer.Parse(reader.GetAttribute("useLineWeight"))
        reader.ReadStartElement("DisplayProperties")

        m_FileId = Long.Parse(reader.GetAttribute("sourceDrawingMasterFileId"))
        m_ParentHandleHigh = Integer.Parse(reader.GetAttribute("parentHandleHigh"))
        m_ParentHandleLow = Integer.Parse(reader.GetAttribute("parentHandleLow"))
        m_Description = reader.GetAttribute("objectDescription")
        reader.ReadStartElement("Vault")

        ' These close Criteria and then Shortcut.
        reader.ReadEndElement()
        reader.ReadEndElement()

        m_IsValid = True

    End Sub


    ''' <summary>
    ''' The handle halves are written as signed decimal text, which Integer.Parse in Load reads back
    ''' unchanged.
    ''' </summary>
    Public Sub Save(ByVal writer As XmlWriter)

        writer.WriteStartElement("Shortcut")
        writer.WriteAttributeString("name", m_ShortcutName)

        writer.WriteStartElement("Criteria")

        writer.WriteStartElement("File")
        writer.WriteAttributeString("name", m_FileName)
        writer.WriteEndElement()

        writer.WriteStartElement("Object")
        writer.WriteAttributeString("type", m_ObjectType)
        writer.WriteAttributeString("useType", m_UseType.ToString())
        writer.WriteAttributeString("name", m_ObjectName)
        writer.WriteAttributeString("useName", m_UseName.ToString())
        writer.WriteAttributeString("version", m_Version.ToString())
        writer.WriteAttributeString("useVersion", m_UseVersion.ToString())
        writer.WriteAttributeString("handleLow", CStr(m_HandleLow))
        writer.WriteAttributeString("handleHigh", CStr(m_HandleHigh))
        writer.WriteAttributeString("useHandle", CStr(m_UseHandle))
        writer.WriteEndElement()

        writer.WriteStartElement("DisplayProperties")
        writer.WriteAttributeString("layer", m_Layer)
        writer.WriteAttributeString("useLayer", m_UseLayer.ToString())
        writer.WriteAttributeString("color", m_Color)
        writer.WriteAttributeString("useColor", m_UseColor.ToString())
        writer.WriteAttributeString("lineType", m_LineType)
        writer.WriteAttributeString("useLineType", m_UseLineType.ToString())
        writer.WriteAttributeString("lineWeight", m_LineWeight)
        writer.WriteAttributeString("useLineWeight", m_UseLineWeight.ToString())
        writer.WriteEndElement()

        writer.WriteStartElement("Vault")
        writer.WriteAttributeString("sourceDrawingMasterFileId", m_FileId.ToString())
        writer.WriteAttributeString("parentHandleHigh", m_ParentHandleHigh.ToString)
        writer.WriteAttributeString("parentHandleLow", m_ParentHandleLow.ToString)
        writer.WriteAttributeString("objectDescription", m_Description)
        writer.WriteEndElement()

        writer.WriteEndElement()

        writer.WriteEndElement()

    End Sub


    ''' <summary>
    ''' Only the version, the use flags and display properties get defaults; names, handles,
    ''' FileId and description stay unset. useHandle defaults to -1 and the other flags to 0.
    ''' </summary>
    Protected Sub SetDefaults()
        m_IsValid = False
        m_UseType = 0
        m_UseName = 0
        m_Version = 1
        m_UseVersion = 0
        m_UseHandle = -1
        m_Layer = "0"
        m_UseLayer = 0
        m_Color = "1"
        m_UseColor = 0
        m_LineType = "ByLayer"
        m_UseLineType = 0
        m_LineWeight = CStr(0)
        m_UseLineWeight = 0
    End Sub


    ''' <summary>
    ''' Tests obj against the interop types in the order surface, profile, alignment, pipe network,
    ''' and returns the name for the first match. Anything else, including Nothing, gives an empty
    ''' string.
    ''' </summary>
    Public Shared Function GetObjectTypeName(ByVal obj As Object) As String
        If TypeOf (obj) Is Autodesk.AECC.Interop.Land.AeccSurface Then
            Return SurfaceTypeName
        ElseIf TypeOf (obj) Is Autodesk.AECC.Interop.Land.AeccProfile Then
            Return ProfileTypeName
        ElseIf TypeOf (obj) Is Autodesk.AECC.Interop.Land.AeccAlignment Then
            Return AlignmentTypeName
        ElseIf TypeOf (obj) Is Autodesk.AECC.Interop.Pipe.AeccPipeNetwork Then
            Return PipeNetworkTypeName
        Else
            Return ""
        End If
    End Function
#End Region


End Class

End Namespace
