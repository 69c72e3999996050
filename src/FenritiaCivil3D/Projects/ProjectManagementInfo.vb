' Reads the user's project settings from three XML files under the host application's roamable
' root folder: a working folder mapping, the active project id and the default login. Each file
' has a nested class that builds its path in the constructor and parses the file in Load, reading
' only the first folder, server or login entry. The outer class creates all three and loads them
' in its constructor, so building it throws if any file is missing or malformed. It then exposes
' their values through read-only properties.
Imports System.Xml
Imports Autodesk.AutoCAD.DatabaseServices


Namespace Projects


Public Class ProjectManagementInfo

#Region "Declared Classes"

    Public Class WorkingFoldersInfo

        Protected m_Path As String = ""
        Protected m_VirtualPath As String = ""
        Protected m_PhysicalPath As String = ""

        Public Sub New()
            m_Path = HostApplicationServices.Current.RoamableRootFolder
            ' The relative path is appended straight onto the root folder text, with no separator
            ' added in between.
            m_Path += "Project Management\WorkingFolders.xml"
        End Sub

        Public Sub Load()

            Dim reader As XmlTextReader = Nothing
            Try
                reader = New XmlTextReader(Me.m_Path)
                reader.XmlResolver = Nothing
                reader.ReadStartElement("WorkingFolders")
                ' Only the first Folder element is read. Its first two children must be
                ' VirtualPath and then PhysicalPath, or ReadElementString throws.
                reader.ReadStartElement("Folder")

                m_VirtualPath = reader.ReadElementString("VirtualPath")
                m_PhysicalPath = reader.ReadElementString("PhysicalPath")

            Catch ex As Exception
                Throw ex
            Finally
                If Not reader Is Nothing Then
                    reader.Close()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Setting XmlPath makes a later Load read a different file. ProjectManagementInfo calls
        ''' Load in its constructor, so a new path takes effect only on a following Load.
        ''' </summary>
        Public Property XmlPath() As String
            Get
                Return m_Path
            End Get
            Set(ByVal value As String)
                m_Path = value
            End Set
        End Property

        Public ReadOnly Property VirtualPath() As String
            Get
                Return m_VirtualPath
            End Get
        End Property

        Public ReadOnly Property PhysicalPath() As String
            Get
                Return m_PhysicalPath
            End Get
        End Property


    End Class

    Public Class ProjectsSelectInfo

        Protected m_Path As String = ""
        Protected m_ActiveProject As Long

        Public Sub New()
            m_Path = HostApplicationServices.Current.RoamableRootFolder
            m_Path += "Project Management\ProjectsSelectInfo.xml"
        End Sub

        Public ReadOnly Property ActiveProject() As Long
            Get
                Return m_ActiveProject
            End Get
        End Property

        Public Sub Load()
            Dim reader As XmlTextReader = Nothing
            Try
                reader = New XmlTextReader(Me.m_Path)
                reader.XmlResolver = Nothing
                reader.ReadStartElement("ProjectsSelectInfo")
                ' The reader stays on the first Server element, whose attribute is read next. Without
                ' whitespace it already stands on Server, which ReadToFollowing would read past.
                If Not reader.IsStartElement("Server") Then reader.ReadToFollowing("Server")

                ' When the attribute is missing, GetAttribute returns Nothing and Long.Parse
                ' throws.
                m_ActiveProject = Long.Parse(reader.GetAttribute("activeProjectID"))
            Catch ex As Exception
                Throw ex
            Finally
                If Not reader Is Nothing Then
                    reader.Close()
                End If
            End Try
        End Sub

    End Class

    Public Class LoginInfo

        Protected m_Path As String = ""
        Protected m_Server As String
        Protected m_VaultName As String
        Protected m_UserName As String

        Public Sub New()
            m_Path = HostApplicationServices.Current.RoamableRootFolder
            m_Path += "Project Management\Login.xml"
        End Sub

        Public ReadOnly Property Server() As String
            Get
                Return m_Server
            End Get
        End Property

        Public ReadOnly Property VaultName() As String
            Get
                Return m_VaultName
            End Get
        End Property

        Public ReadOnly Property UserName() As String
            Get
                Return m_UserName
            End Get
        End Property


        Public Sub Load()
            Dim reader As XmlTextReader = Nothing
            Try
                reader = New XmlTextReader(Me.m_Path)
                reader.XmlResolver = Nothing
                ' The children of DefaultLogin must come in the order UserName, Server, VaultName;
                ' any other order throws.
                reader.ReadStartElement("LoginPreferences")
                reader.ReadStartElement("DefaultLogin")

                m_UserName = reader.ReadElementString("UserName")
                m_Server = reader.ReadElementString("Server")
                m_VaultName = reader.ReadElementString("VaultName")
            Catch ex As Exception
                Throw ex
            Finally
                If Not reader Is Nothing Then
                    reader.Close()
                End If
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Fixed relative folder paths, with forward slashes at both ends; nothing here is read from a
    ''' file.
    ''' </summary>
    Public Class ApplicationSettings

        Public ReadOnly Property SurfacePath() As String
            Get
                Return "/Surfaces/"
            End Get
        End Property

        Public ReadOnly Property AlignmentPath() As String
            Get
                Return "/Alignments/"
            End Get
        End Property

        Public ReadOnly Property PipeNetworkPath() As String
            Get
                Return "/PipeNetworks/"
            End Get
        End Property

    End Class

#End Region

#Region "Members variables"

    Protected m_LoginInfo As LoginInfo
    Protected m_SelectInfo As ProjectsSelectInfo
    Protected m_FoldersInfo As WorkingFoldersInfo
    Protected m_Settings As ApplicationSettings

#End Region

#Region "Class construct"

    ''' <summary>
    ''' The three file-backed parts must exist before Load runs; the settings object needs no
    ''' loading.
    ''' </summary>
    Public Sub New()

        Me.m_FoldersInfo = New WorkingFoldersInfo
        Me.m_SelectInfo = New ProjectsSelectInfo
        Me.m_LoginInfo = New LoginInfo
        Me.m_Settings = New ApplicationSettings

        Me.Load()
    End Sub

#End Region

    ''' <summary>
    ''' Reloads the folders, then the project selection, then the login. The first failure stops the
    ''' rest, so later parts keep their earlier values.
    ''' </summary>
    Public Sub Load()
        Me.m_FoldersInfo.Load()
        Me.m_SelectInfo.Load()
        Me.m_LoginInfo.Load()
    End Sub

    ''' <summary>
    ''' These properties forward to the nested objects without re-reading any file; call Load to
    ''' pick up changes made on disk.
    ''' </summary>
    Public ReadOnly Property UserName() As String
        Get
            Return Me.m_LoginInfo.UserName
        End Get
    End Property

    Public ReadOnly Property ActiveServer() As String
        Get
            Return Me.m_LoginInfo.Server
        End Get
    End Property

    Public ReadOnly Property ActiveVaultName() As String
        Get
            Return Me.m_LoginInfo.VaultName
        End Get
    End Property

    Public ReadOnly Property ActiveProjectID() As Long
        Get
            Return Me.m_SelectInfo.ActiveProject
        End Get
    End Property

    Public ReadOnly Property VirtualPath() As String
        Get
            Return Me.m_FoldersInfo.VirtualPath
        End Get
    End Property

    Public ReadOnly Property PhysicalPath() As String
        Get
            Return Me.m_FoldersInfo.PhysicalPath
        End Get
    End Property

    Public ReadOnly Property Settings() As ApplicationSettings
        Get
            Return Me.m_Settings
        End Get
    End Property

End Class

End Namespace
