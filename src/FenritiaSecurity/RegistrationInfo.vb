Imports Microsoft.Win32
Imports System.Diagnostics

Public Class RegistrationInfo

#Region "DATA MEMBERS"

    Private Const NameKey As String = "Name"
    Private Const CompanyKey As String = "Company"
    Private Const CodeKey As String = "RegistrationCode"
    Private Const EmailKey As String = "EmailAddress"
    Private Const LicenseKey As String = "LicenseNumber"
    Private Const m_strKey As String = "Software\Fenritia\IntersectionBuilder"
    Private Const m_strInstallKey As String = "InstallDir"
    Private Const m_strMainFile As String = "IntersectionBuilder.dll"

    Private m_strName As String = ""
    Private m_strCompany As String = ""
    Private m_strCode As [String] = ""
    Private m_strEmail As String = ""
    Private m_strLicenseNumber As String = ""

#End Region ' DATA MEMBERS

#Region "PROPERTIES"
    Public ReadOnly Property InstallationDirectory() As String
        Get
            Dim strValue As String
            ' The key must exist. The value is returned exactly as stored.
            Dim rkey As RegistryKey = Registry.LocalMachine.OpenSubKey(Key, False)
            strValue = CType(rkey.GetValue(m_strInstallKey), String)
            rkey.Close()
            Return strValue
        End Get
    End Property


    Public ReadOnly Property ApplicationKey() As String
        Get
            Dim strValue As String = "Intersection Builder v"

            ' Any failure here is swallowed, and the bare prefix "Intersection Builder v" is
            ' returned instead.
            Try
                Dim rkey As RegistryKey = Registry.LocalMachine.OpenSubKey(Key, False)
                Dim strDir As String = InstallationDirectory
                rkey.Close()

                ' The stored InstallDir is joined to the file name with no separator added, so it
                ' must already end in a backslash for the version lookup to find the file.
                Dim versionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(strDir + m_strMainFile)
                Dim strVer() As String = versionInfo.FileVersion.Split(New [Char]() {"."c})
                strValue = strValue + strVer(0) + "|" + Me.Name + "|" + Me.Company
            Catch
            End Try

            Return strValue
        End Get
    End Property

    ''' <summary>
    ''' Gets the BaseKey Product Key
    ''' </summary>
    Public ReadOnly Property Key() As String
        Get
            Return m_strKey
        End Get
    End Property


    ''' <summary>
    ''' Gets and Sets the Name in the Registry. Updates the Member member m_strName.
    ''' </summary>
    Public Property Name() As String
        Get
            Return m_strName
        End Get
        Set(ByVal Value As String)
            ' The field is set before the write, so it already holds the new value if the write
            ' throws.
            m_strName = Value
            ' Write to Registry and Set to member
            Registry.LocalMachine.CreateSubKey(Key)
            ' CreateSubKey runs first so that the key exists before it is opened for writing.
            Dim rkey As RegistryKey = Registry.LocalMachine.OpenSubKey(Key, True)

            rkey.SetValue(NameKey, Value)
            rkey.Close()
            m_strName = Value
        End Set
    End Property


    ''' <summary>
    ''' Gets and Sets the Company Name in the Registry. Updates the Member member m_strCompany.
    ''' </summary>
    Public Property Company() As String
        Get
            Return m_strCompany
        End Get
        Set(ByVal Value As String)

            ' Write to Registry and Set to member
            Registry.LocalMachine.CreateSubKey(Key)
            Dim rkey As RegistryKey = Registry.LocalMachine.OpenSubKey(Key, True)

            rkey.SetValue(CompanyKey, Value)
            rkey.Close()
            ' The field changes only after the registry write succeeds.
            m_strCompany = Value

        End Set
    End Property


    ''' <summary>
    ''' Gets and Sets the Registration Code in the Registry. Updates the Member m_strCode.
    ''' </summary>
    Public Property RegistrationCode() As String
        Get
            Return m_strCode
        End Get
        Set(ByVal Value As String)

            ' Write to Registry and Set to member
            Registry.LocalMachine.CreateSubKey(Key)
            Dim rkey As RegistryKey = Registry.LocalMachine.OpenSubKey(Key, True)

            rkey.SetValue(CodeKey, Value)
            rkey.Close()
            m_strCode = Value

        End Set
    End Property


    ''' <summary>
    ''' Gets and Sets the Email in the Registry. Updates the Member m_strEmail.
    ''' </summary>
    Public Property EmailAddress() As String
        Get
            Return m_strEmail
        End Get
        Set(ByVal Value As String)

            ' Write to Registry and Set to member
            Registry.LocalMachine.CreateSubKey(Key)
            Dim rkey As RegistryKey = Registry.LocalMachine.OpenSubKey(Key, True)

            rkey.SetValue(EmailKey, Value)
            rkey.Close()
            m_strEmail = Value
        End Set
    End Property

    Public Property LicenseNumber() As String
        Get
            Return m_strLicenseNumber
        End Get
        Set(ByVal Value As String)

            ' Write to Registry and Set to member
            Registry.LocalMachine.CreateSubKey(Key)
            Dim rkey As RegistryKey = Registry.LocalMachine.OpenSubKey(Key, True)

            rkey.SetValue(LicenseKey, Value)
            rkey.Close()
            m_strLicenseNumber = Value
        End Set
    End Property

#End Region ' PROPERTIES

#Region "CLASS CONSTRUCTORS/METHODS"
    Public Sub New()
        Dim rkey As RegistryKey = Nothing

        ' If the key cannot be read, the exception is swallowed and the fields keep their ""
        ' defaults.
        Try
            ' Read the Values out of the Existing Registry Key
            rkey = Registry.LocalMachine.OpenSubKey(Key, False)

            ' GetValue returns Nothing for a missing value name, so a field can end up Nothing
            ' rather than "".
            m_strName = CType(rkey.GetValue(NameKey), String)
            m_strCompany = CType(rkey.GetValue(CompanyKey), String)
            m_strCode = CType(rkey.GetValue(CodeKey), String)
            m_strLicenseNumber = CType(rkey.GetValue(LicenseKey), String)
            m_strEmail = CType(rkey.GetValue(EmailKey), String)
        Catch
        Finally
            If Not rkey Is Nothing Then
                rkey.Close()
            End If
        End Try
    End Sub

#End Region ' CLASS CONSTRUCTORS/METHODS


End Class
