' Keeps an ordered in-memory list of DataShortcut entries tied to one file name. The list can be
' searched by shortcut name, by object type and name, or by file id and handle, each a linear scan
' that returns the first match. Load and Save move the whole list to and from the file, handing
' each entry to DataShortcut.Load and DataShortcut.Save. GetDirectoryStructure turns the entries'
' file paths into a folder tree.
Imports System.Xml
Imports System.Collections
Imports System.Collections.Specialized
Imports Autodesk.AutoCAD.DatabaseServices


Namespace Projects


Public Class DataShortcutList


#Region "Class Members"

    ' The name of the file containing the shortcut list
    Private m_FileName As String

    ' The list of shortcuts
    Private m_List As ArrayList

    Private m_ProjectDescription As String

#End Region


#Region "Class Construction"

    Public Sub New()
        m_List = New ArrayList
    End Sub

    Public Sub New(ByVal fname As String)
        m_List = New ArrayList
        m_FileName = fname
    End Sub

#End Region


#Region "Class Instance Properties"

    ' The name of the file containing the list
    Public Property FileName() As String
        Get
            Return m_FileName
        End Get
        Set(ByVal value As String)
            m_FileName = value
        End Set
    End Property

    ' The list of shortcuts
    Public ReadOnly Property List() As ArrayList
        Get
            ' Callers get the live list, not a copy. Items added through it skip Add's duplicate
            ' check, and since every lookup casts each item to DataShortcut, an item of another
            ' type makes those lookups throw.
            Return m_List
        End Get
    End Property

    Public Property ProjectDescription() As String
        Get
            Return Me.m_ProjectDescription
        End Get
        Set(ByVal value As String)
            Me.m_ProjectDescription = value
        End Set
    End Property

#End Region


#Region "Class Methods"

    ''' <summary>
    ''' Only ShortcutName is checked for duplicates, so two entries with the same object type and
    ''' name but different file paths are both accepted.
    ''' </summary>
    Public Sub Add(ByVal item As DataShortcut)
        If Me.Contains(item.ShortcutName) Then
            Throw New Exception("Duplicate shortcut name")
        End If
        m_List.Add(item)
    End Sub

    ' see if we contain a shortcut
    Public Function Contains( _
        ByVal shortcutName As String) As Boolean
        Dim rtn As Boolean = False

        Dim e As IEnumerator = m_List.GetEnumerator()
        Do While (e.MoveNext())
            Dim s As DataShortcut = CType(e.Current, DataShortcut)
            If s.ShortcutName = shortcutName Then
                rtn = True
                Exit Do
            End If
        Loop

        Return rtn
    End Function

    ' see if we contain the object with given type and name
    Public Function Contains( _
        ByVal objectType As String, _
        ByVal objectName As String) As Boolean
        Dim rtn As Boolean = False

        Dim e As IEnumerator = m_List.GetEnumerator()
        Do While (e.MoveNext())
            Dim s As DataShortcut = CType(e.Current, DataShortcut)
            If s.ObjectType = objectType AndAlso s.ObjectName = objectName Then
                rtn = True
                Exit Do
            End If
        Loop

        Return rtn
    End Function

    ' find the shortcut with given identifiers
    Public Function Find( _
        ByVal fid As Long, _
        ByVal hdl As Handle) As DataShortcut
        Dim rtn As DataShortcut = Nothing

        Dim e As IEnumerator = m_List.GetEnumerator()
        Do While (e.MoveNext())
            Dim s As DataShortcut = CType(e.Current, DataShortcut)
            ' Both the file id and the handle must match, because the same handle can occur under
            ' different file ids.
            If s.FileId = fid And s.ObjectHandle = hdl Then
                rtn = s
                Exit Do
            End If
        Loop

        Return rtn
    End Function

    Public Function Find( _
        ByVal shortcutName As String _
        ) As DataShortcut
        Dim rtn As DataShortcut = Nothing

        Dim e As IEnumerator = m_List.GetEnumerator()
        Do While (e.MoveNext())
            Dim s As DataShortcut = CType(e.Current, DataShortcut)
            If s.ShortcutName = shortcutName Then
                rtn = s
                Exit Do
            End If
        Loop

        Return rtn
    End Function

    Public Function Find( _
        ByVal objectType As String, _
        ByVal objectName As String) As DataShortcut
        Dim rtn As DataShortcut = Nothing

        Dim e As IEnumerator = m_List.GetEnumerator()
        Do While (e.MoveNext())
            Dim s As DataShortcut = CType(e.Current, DataShortcut)
            If s.ObjectType = objectType AndAlso s.ObjectName = objectName Then
                rtn = s
                Exit Do
            End If
        Loop

        Return rtn
    End Function

    ''' <summary>
    ''' Builds nested OrderedDictionary objects from the folders in each FileName, leaving out the
    ''' last part, the file itself. Keys keep first-seen order, and the leaves are empty
    ''' dictionaries. For "Proj\Surfaces\EG.dwg" and "Proj\Alignments\A.dwg" the result is Proj
    ''' holding Surfaces and Alignments. A FileName with no backslash adds nothing, and a leading
    ''' backslash gives an empty-string key.
    ''' </summary>
    Public Function GetDirectoryStructure() As OrderedDictionary
        Dim rtn As New OrderedDictionary

        Dim e As IEnumerator = m_List.GetEnumerator()
        Do While (e.MoveNext())
            Dim pathParts() As String = CType(e.Current, DataShortcut).FileName.Split(CChar("\"))
            Dim currDictionary As OrderedDictionary = rtn
            For i As Integer = 0 To pathParts.Length - 2
                If Not currDictionary.Contains(pathParts(i)) Then
                    currDictionary.Add(pathParts(i), New OrderedDictionary)
                End If
                currDictionary = CType(currDictionary.Item(pathParts(i)), OrderedDictionary)
            Next
        Loop

        Return rtn
    End Function

    ''' <summary>
    ''' Replaces the list with the file's contents. Shortcuts are read until the reader stands on
    ''' an end tag, so an empty Shortcuts element gives an empty list. If a parse fails, the
    ''' shortcuts read so far stay in the list, and the file is closed all the same.
    ''' </summary>
    Public Sub Load()
        Dim reader As XmlReader = XmlReader.Create(FileName)
        Try
            reader.ReadStartElement("ProjectInfo")

            m_ProjectDescription = reader.ReadElementString("ProjectDesc")

            reader.ReadStartElement("Shortcuts")

            m_List.Clear()

            Do Until (reader.NodeType = XmlNodeType.EndElement)
                Dim s As New DataShortcut
                s.Load(reader)
                m_List.Add(s)
            Loop
        Finally
            reader.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Fragment conformance keeps the writer from adding an XML declaration. The default settings
    ''' add no indentation, which DataShortcut.Load depends on, since it reads attributes from the
    ''' current node without skipping whitespace.
    ''' </summary>
    Public Sub Save()
        Dim settings As New XmlWriterSettings
        settings.ConformanceLevel = ConformanceLevel.Fragment

        Dim writer As XmlWriter = XmlWriter.Create(FileName, settings)

        writer.WriteStartElement("ProjectInfo")

        writer.WriteElementString("ProjectDesc", Me.m_ProjectDescription)

        writer.WriteStartElement("Shortcuts")

        Dim e As IEnumerator = m_List.GetEnumerator()
        Do While (e.MoveNext())
            Dim s As DataShortcut = _
                CType(e.Current, DataShortcut)
            s.Save(writer)
        Loop

        writer.WriteEndElement()

        writer.WriteEndElement()

        ' Closing flushes the buffered output, so the file is complete only after this call.
        writer.Close()
    End Sub

#End Region


End Class

End Namespace
