' Holds the settings for reading points from a database: which ADO.NET provider to use, the
' connection and query text, the columns that give X, Y and Z, a fallback Z, and a map from
' attribute names to data column names. Save writes these settings as an XML file, and Load reads
' the same layout back in the same element order, so the two must change together.
' CreateConnection turns the provider choice and connection string into an unopened connection.
' PointParameters hands the column names and default Z on to other code. The shared helpers build
' connection strings to put in ConnectionString.
Imports System.Collections.Specialized
Imports System.Data.Common
Imports System.Xml


Public Class DBPointQuery


#Region "Enumerated Types"

    ''' <summary>
    ''' The numeric values are not stored: Save writes the member name, and Load parses that name
    ''' back without regard to case.
    ''' </summary>
    Public Enum ConnectionTypeEnum
        ODBC = 0
        OleDb = 1
        SqlClient = 2
    End Enum

#End Region


#Region "Class Members"

    Private m_ConnectionType As ConnectionTypeEnum
    Private m_ConnectionString As String
    Private m_QueryString As String
    Private m_XColumnName As String
    Private m_YColumnName As String
    Private m_ZColumnName As String
    Private m_DefaultZValue As Double

    ''' <summary>
    ''' Load swaps in a new collection rather than filling this one, so a collection fetched earlier
    ''' through AttributeMap is no longer the one this object holds after a Load.
    ''' </summary>
    Private m_AttributeMap As New NameValueCollection

#End Region


#Region "Class Construction"

    Public Sub New()

    End Sub

#End Region


#Region "Class Instance Members"

    ''' <summary>
    ''' The highest file layout version this class reads. Save stamps it into the file, and Load
    ''' rejects any file with a larger number while accepting smaller ones.
    ''' </summary>
    Public Overridable ReadOnly Property CurrentVersion() As Integer
        Get
            Return 1
        End Get
    End Property


    Public Overridable Property ConnectionType() As ConnectionTypeEnum
        Get
            Return m_ConnectionType
        End Get
        Set(ByVal value As ConnectionTypeEnum)
            m_ConnectionType = value
        End Set
    End Property


    Public Overridable Property ConnectionString() As String
        Get
            Return m_ConnectionString
        End Get
        Set(ByVal value As String)
            m_ConnectionString = value
        End Set
    End Property


    Public Overridable Property QueryString() As String
        Get
            Return m_QueryString
        End Get
        Set(ByVal value As String)
            m_QueryString = value
        End Set
    End Property


    Public Overridable Property XColumnName() As String
        Get
            Return m_XColumnName
        End Get
        Set(ByVal value As String)
            m_XColumnName = value
        End Set
    End Property


    Public Overridable Property YColumnName() As String
        Get
            Return m_YColumnName
        End Get
        Set(ByVal value As String)
            m_YColumnName = value
        End Set
    End Property


    Public Overridable Property ZColumnName() As String
        Get
            Return m_ZColumnName
        End Get
        Set(ByVal value As String)
            m_ZColumnName = value
        End Set
    End Property


    Public Overridable Property DefaultZValue() As Double
        Get
            Return m_DefaultZValue
        End Get
        Set(ByVal value As Double)
            m_DefaultZValue = value
        End Set
    End Property


    ''' <summary>
    ''' The property can't be reassigned, but the collection it returns can be edited in place, and
    ''' those entries are what Save writes.
    ''' </summary>
    Public Overridable ReadOnly Property AttributeMap() As NameValueCollection
        Get
            Return m_AttributeMap
        End Get
    End Property


    ''' <summary>
    ''' Builds a new DBPointParameters on each call from the current column names and default Z; the
    ''' connection, query and attribute map are not passed on.
    ''' </summary>
    Public ReadOnly Property PointParameters() As DBPointParameters
        Get
            Dim rtn As New DBPointParameters

            rtn.XColumnName = Me.XColumnName
            rtn.YColumnName = Me.YColumnName
            rtn.ZColumnName = Me.ZColumnName
            rtn.DefaultZValue = Me.DefaultZValue

            Return rtn
        End Get
    End Property

#End Region


#Region "Class Methods"

    ''' <summary>
    ''' The returned connection has its connection string set but is not opened here; opening and
    ''' disposing it are left to the caller.
    ''' </summary>
    Public Overridable Function CreateConnection() As DbConnection
        Dim rtn As DbConnection = Nothing

        ' Each member selects its own provider class, so ConnectionString must be in that
        ' provider's syntax, for example one made by ExcelConnectionString for the same type.
        Select Case Me.ConnectionType
            Case ConnectionTypeEnum.ODBC
                rtn = New System.Data.Odbc.OdbcConnection
            Case ConnectionTypeEnum.OleDb
                rtn = New System.Data.OleDb.OleDbConnection
            Case ConnectionTypeEnum.SqlClient
                rtn = New System.Data.SqlClient.SqlConnection
        End Select

        rtn.ConnectionString = Me.ConnectionString

        Return rtn
    End Function


    ''' <summary>
    ''' Reads a file in the layout Save writes. Every value goes to a local first, and the
    ''' properties are set only after the whole file, closing tags included, has parsed. A bad file
    ''' therefore throws and leaves this object as it was. The reader is closed whether parsing
    ''' succeeds or fails.
    ''' </summary>
    Public Overridable Sub Load(ByVal fname As String)
        Dim reader As XmlTextReader = Nothing

        Dim lConnectionType As ConnectionTypeEnum
        Dim lConnectionString As String
        Dim lQueryString As String
        Dim lXCol As String
        Dim lYCol As String
        Dim lZCol As String
        Dim lDefZ As Double
        Dim lAttributeMap As New NameValueCollection

        Try
            reader = New XmlTextReader(fname)
            ' With no resolver, the reader does not fetch external resources that the file refers
            ' to.
            reader.XmlResolver = Nothing

            reader.Read()
            reader.MoveToElement()

            ' ReadStartElement moves past the XML declaration and the comment that Save writes
            ' before it checks that the root is DBPointQuery.
            reader.ReadStartElement("DBPointQuery")

            Dim Version As Integer = CInt(reader.ReadElementString("Version"))
            If Version > Me.CurrentVersion Then
                Throw New ApplicationException("Unsupported version")
            End If

            reader.ReadStartElement("QueryParameters")

            ' Accepts the member name in any case, such as "sqlclient"; text that names no member
            ' throws.
            lConnectionType = _
                CType([Enum].Parse(GetType(ConnectionTypeEnum), _
                          reader.ReadElementString("ConnectionType"), True), _
                          ConnectionTypeEnum)
            lConnectionString = reader.ReadElementString("ConnectionString")
            lQueryString = reader.ReadElementString("QueryString")
            lXCol = reader.ReadElementString("XColumnName")
            lYCol = reader.ReadElementString("YColumnName")
            lZCol = reader.ReadElementString("ZColumnName")
            ' XmlConvert reads the number independently of the machine's culture, the same way
            ' Save writes it, so "1.5" comes back as 1.5 on every system.
            lDefZ = XmlConvert.ToDouble(reader.ReadElementString("DefaultZ"))

            reader.ReadEndElement() 'QueryParameters

            reader.ReadStartElement("AttributeMap")

            ' Count alone decides how many MapEntry elements are read, and zero reads none. If the
            ' file holds more entries than Count, the next ReadEndElement meets a MapEntry instead
            ' of the closing AttributeMap tag and throws.
            Dim count As Integer = XmlConvert.ToInt32(reader.ReadElementString("Count"))

            For i As Integer = 1 To count
                reader.ReadStartElement("MapEntry")

                Dim sAtt As String = reader.ReadElementString("Attribute")
                Dim sCol As String = reader.ReadElementString("DataColumnName")

                ' Add appends to an existing key rather than replacing it, so a repeated Attribute
                ' name keeps both column names under one key.
                lAttributeMap.Add(sAtt, sCol)

                reader.ReadEndElement()
            Next

            reader.ReadEndElement() 'AttributeMap

            reader.ReadEndElement() 'DBPointQuery

            Me.ConnectionType = lConnectionType
            Me.ConnectionString = lConnectionString
            Me.QueryString = lQueryString
            Me.XColumnName = lXCol
            Me.YColumnName = lYCol
            Me.ZColumnName = lZCol
            Me.DefaultZValue = lDefZ
            m_AttributeMap = lAttributeMap

        Catch e As Exception
            Throw e
        Finally
            If Not reader Is Nothing Then
                reader.Close()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Writes the elements in exactly the order Load reads them, so renaming or reordering anything
    ''' here needs the same change in Load.
    ''' </summary>
    Public Overridable Sub Save(ByVal fname As String)
        Dim writer As XmlTextWriter = Nothing

        Try
            writer = New XmlTextWriter(fname, System.Text.Encoding.ASCII)

            writer.WriteStartDocument()

            writer.WriteComment("DBPoint Saved Query")

            writer.WriteStartElement("DBPointQuery")
            writer.WriteElementString("Version", Me.CurrentVersion.ToString())

            writer.WriteStartElement("QueryParameters")
            writer.WriteElementString("ConnectionType", Me.ConnectionType.ToString())
            writer.WriteElementString("ConnectionString", Me.ConnectionString)
            writer.WriteElementString("QueryString", Me.QueryString)
            writer.WriteElementString("XColumnName", Me.XColumnName)
            writer.WriteElementString("YColumnName", Me.YColumnName)
            writer.WriteElementString("ZColumnName", Me.ZColumnName)
            writer.WriteElementString("DefaultZ", XmlConvert.ToString(Me.DefaultZValue))
            writer.WriteEndElement() 'QueryParameters

            writer.WriteStartElement("AttributeMap")
            ' Count is the number of distinct keys, and Get returns all of a key's values joined
            ' by commas. After Add("Depth", "D1") and Add("Depth", "D2"), one MapEntry is written
            ' with DataColumnName "D1,D2", and Load reads that back as a single value.
            writer.WriteElementString("Count", Me.AttributeMap.Keys.Count.ToString())
            Dim en As IEnumerator = Me.AttributeMap.Keys.GetEnumerator
            Do While en.MoveNext
                Dim s As String = CType(en.Current, String)
                writer.WriteStartElement("MapEntry")
                writer.WriteElementString("Attribute", s)
                writer.WriteElementString("DataColumnName", Me.AttributeMap.Get(s))
                writer.WriteEndElement()
            Loop
            writer.WriteEndElement() 'AttributeMap

            writer.WriteEndElement() 'DBPointQuery

            writer.WriteEndDocument()

            writer.Close()

        Catch e As Exception
            Throw e
        Finally
            If Not writer Is Nothing Then
                writer.Close()
            End If
        End Try
    End Sub


    ' The following is a set of useful functions 
    ' to make connecting to commom data sources 
    ' easier.

    Public Shared Function ExcelConnectionString( _
        ByVal conntype As ConnectionTypeEnum, _
        ByVal fname As String, _
        ByVal FirstRowHasNames As Boolean) As String

        ' Returns an ODBC or OLE DB connection string for a spreadsheet file, with the header flag
        ' taken from FirstRowHasNames. fname is inserted as given, without quoting. SqlClient has
        ' no such form here, so it gets Nothing.
        Select Case conntype
            Case ConnectionTypeEnum.ODBC
                If FirstRowHasNames Then
                    Return "Driver={Microsoft Excel Driver (*.xls)};" + _
                        "DBQ=" + fname + ";FirstRowHasNames=1"
                Else
                    Return "Driver={Microsoft Excel Driver (*.xls)};" + _
                        "DBQ=" + fname + ";FirstRowHasNames=0"
                End If
            Case ConnectionTypeEnum.OleDb
                If FirstRowHasNames Then
                    Return "Provider=Microsoft.Jet.OLEDB.4.0;" + _
                        "Data Source=" + fname + ";" + _
                        "Extended Properties=""Excel 8.0;HDR=Yes"""
                Else
                    Return "Provider=Microsoft.Jet.OLEDB.4.0;" + _
                        "Data Source=" + fname + ";" + _
                        "Extended Properties=""Excel 8.0;HDR=No"""
                End If
            Case Else
                Return Nothing
        End Select
    End Function

    Public Shared Function EQuISConnectionString( _
        ByVal conntype As ConnectionTypeEnum) As String

        ' Returns a fixed connection string for one preset server and database, written in the
        ' syntax of the chosen provider. All three forms use Windows integrated authentication
        ' rather than a user name and password. A value outside the enum gives Nothing.
        Select Case conntype
            Case ConnectionTypeEnum.ODBC
                Return "Driver={SQL Native Client};" + _
                    "Server=gisdb.example;" + _
                    "Description=desc;" + _
                    "Trusted_Connection=Yes;" + _
                    "DATABASE=Fenritia Equis Enterprise;"
            Case ConnectionTypeEnum.OleDb
                Return "Provider=SQLNCLI;" + _
                    "Integrated Security=SSPI;" + _
                    "Persist Security Info=False;" + _
                    "Initial Catalog=Fenritia Equis Enterprise;" + _
                    "Data Source=gisdb.example"
            Case ConnectionTypeEnum.SqlClient
                Return "Integrated Security=SSPI;" + _
                    "Persist Security Info=False;" + _
                    "Initial Catalog=Fenritia Equis Enterprise;" + _
                    "Data Source=gisdb.example"
            Case Else
                Return Nothing
        End Select
    End Function

#End Region

  
End Class
