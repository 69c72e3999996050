Imports System.Data.Odbc
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AECC.Interop.Land
Imports Fenritia.Civil3D
Imports CT = Fenritia.Civil3D.DBPointQuery.ConnectionTypeEnum

''' <summary>
''' Tests saving and loading point queries, building connections and connection strings, and adding
''' points, Civil 3D points and blocks from rows of data.
''' </summary>
Public Class PointImportTests
    ''' <summary>
    ''' Shared column settings for the add tests. DefaultZValue 9.5 is the elevation given to any
    ''' row without a usable z.
    ''' </summary>
    Private Shared ReadOnly P As New DBPointParameters With {.XColumnName = "x", .YColumnName = "y", .ZColumnName = "z", .DefaultZValue = 9.5}

    Private Shared Function TempFile(ByVal ext As String) As String
        ' A fresh GUID in each name keeps files from separate tests and separate runs apart.
        Return IO.Path.Combine(IO.Path.GetTempPath(), "ib-pt-" & Guid.NewGuid().ToString("N") & ext)
    End Function

    ''' <summary>A reader over string columns; "-" is NULL.</summary>
    Private Shared Function Rows(ByVal cols As String, ByVal ParamArray values As String()) As DataTableReader
        Dim t As New DataTable
        For Each c As String In cols.Split(","c) : t.Columns.Add(c) : Next
        For Each r As String In values
            ' Only "-" becomes DBNull, and an empty field stays an empty string. The add tests
            ' below expect both to be treated as a missing value.
            t.Rows.Add(r.Split(","c).Select(Function(v) If(v = "-", CObj(DBNull.Value), v)).ToArray())
        Next
        Return t.CreateDataReader()
    End Function

    Private Shared Function InModel(Of T)(ByVal db As Database) As List(Of T)
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            ' ToList runs the query inside the Using block; a lazy query would open the objects
            ' only after the transaction had been disposed.
            Return ms.Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of T)().ToList()
        End Using
    End Function

    Private Shared Function NewQuery() As DBPointQuery
        ' The Z column also feeds the HEIGHT attribute below, so one column can serve both as a
        ' coordinate and as an attribute.
        Dim q As New DBPointQuery With {.ConnectionType = CT.SqlClient, .ConnectionString = "Data Source=db;Initial Catalog=survey",
            .QueryString = "SELECT e, n, h FROM pts WHERE h > 0", .XColumnName = "e", .YColumnName = "n", .ZColumnName = "h", .DefaultZValue = 1.5}
        ' AttributeMap keys are block attribute tags and its values are column names, as
        ' AddBlocksFillsMappedAttributes shows with SPECIES and kind.
        q.AttributeMap.Add("SPECIES", "kind")
        q.AttributeMap.Add("HEIGHT", "h")
        Return q
    End Function

    <Fact>
    Public Sub SaveLoadRoundTrip()
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' German formatting writes 1.5 as 1,5, so passing under de-DE shows that the saved file
        ' does not depend on the current culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Dim file As String = TempFile(".xml")
            NewQuery().Save(file)
            Dim q As New DBPointQuery
            q.Load(file)
            Assert.Equal(CT.SqlClient, q.ConnectionType)
            Assert.Equal("Data Source=db;Initial Catalog=survey", q.ConnectionString)
            Assert.Equal("SELECT e, n, h FROM pts WHERE h > 0", q.QueryString)
            Assert.Equal({"e", "n", "h"}, {q.XColumnName, q.YColumnName, q.ZColumnName})
            Assert.Equal(1.5, q.DefaultZValue)
            ' Keys keep the order in which they were added.
            Assert.Equal({"SPECIES", "HEIGHT"}, q.AttributeMap.AllKeys)
            Assert.Equal({"kind", "h"}, {q.AttributeMap("SPECIES"), q.AttributeMap("HEIGHT")})
        Finally
            ' The culture is restored in Finally so a failed assertion does not leave it changed
            ' for later tests on this thread.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub LoadRefusesNewerVersion()
        Dim file As String = TempFile(".xml")
        NewQuery().Save(file)
        ' Raising the version number in the saved file is enough to make Load refuse it.
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace("<Version>1</Version>", "<Version>2</Version>"))
        Dim q As New DBPointQuery With {.ConnectionString = "old", .XColumnName = "x"}
        Dim ex = Assert.Throws(Of ApplicationException)(Sub() q.Load(file))
        Assert.Equal("Unsupported version", ex.Message)
        ' A refused load leaves the object as it was: fields set beforehand keep their values,
        ' unset ones stay Nothing, and no attribute mapping is added.
        Assert.Equal({"old", "x", Nothing}, {q.ConnectionString, q.XColumnName, q.QueryString})
        ' ODBC is the value a new query holds when ConnectionType is never set.
        Assert.Equal(CT.ODBC, q.ConnectionType)
        Assert.Empty(q.AttributeMap)
    End Sub

    <Fact>
    Public Sub CreateConnectionByType()
        Dim q As New DBPointQuery With {.ConnectionType = CT.ODBC, .ConnectionString = "Driver=SQLite3;Database=a.db"}
        ' The connection class follows ConnectionType, and the connection string is passed through
        ' unchanged.
        Assert.IsType(Of OdbcConnection)(q.CreateConnection())
        Assert.Equal("Driver=SQLite3;Database=a.db", q.CreateConnection().ConnectionString)
        q.ConnectionType = CT.SqlClient
        q.ConnectionString = "Data Source=gis;Initial Catalog=survey"
        Assert.IsType(Of SqlClient.SqlConnection)(q.CreateConnection())
        Assert.Equal("Data Source=gis;Initial Catalog=survey", q.CreateConnection().ConnectionString)
    End Sub

    <Fact>
    Public Sub ConnectionStrings()
        Dim xo As String = "Driver={Microsoft Excel Driver (*.xls)};DBQ=c:\p.xls;FirstRowHasNames="
        Dim xj As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=c:\p.xls;Extended Properties=""Excel 8.0;HDR="
        ' The header flag is written as 1 or 0 for ODBC and as Yes or No for OleDb, where a
        ' closing quote ends the extended properties.
        Assert.Equal(xo & "1", DBPointQuery.ExcelConnectionString(CT.ODBC, "c:\p.xls", True))
        Assert.Equal(xo & "0", DBPointQuery.ExcelConnectionString(CT.ODBC, "c:\p.xls", False))
        Assert.Equal(xj & "Yes""", DBPointQuery.ExcelConnectionString(CT.OleDb, "c:\p.xls", True))
        Assert.Equal(xj & "No""", DBPointQuery.ExcelConnectionString(CT.OleDb, "c:\p.xls", False))
        ' SqlClient has no Excel form, so Nothing is returned.
        Assert.Null(DBPointQuery.ExcelConnectionString(CT.SqlClient, "c:\p.xls", True))
        Dim sql As String = "Integrated Security=SSPI;Persist Security Info=False;Initial Catalog=Fenritia Equis Enterprise;Data Source=gisdb.example"
        ' The ODBC form is built on its own, while the OleDb form is the SqlClient string with a
        ' provider prefix.
        Assert.Equal("Driver={SQL Native Client};Server=gisdb.example;Description=desc;Trusted_Connection=Yes;DATABASE=Fenritia Equis Enterprise;", DBPointQuery.EQuISConnectionString(CT.ODBC))
        Assert.Equal("Provider=SQLNCLI;" & sql, DBPointQuery.EQuISConnectionString(CT.OleDb))
        Assert.Equal(sql, DBPointQuery.EQuISConnectionString(CT.SqlClient))
    End Sub

    <Fact>
    Public Sub AddDBPointsFromSavedOdbcQuery()
        Dim file As String = TempFile(".xml")
        ' A new database file name on each run means the table created below does not exist yet.
        ' Saving and then loading the query shows that points come through a reloaded query.
        Dim saved As New DBPointQuery With {.ConnectionType = CT.ODBC, .ConnectionString = "Driver=SQLite3;Database=" & TempFile(".db"),
            .QueryString = "SELECT x, y, z FROM p", .XColumnName = "x", .YColumnName = "y", .ZColumnName = "z", .DefaultZValue = 9.5}
        saved.Save(file)
        Dim q As New DBPointQuery
        q.Load(file)
        Dim doc As Document = OpenDrawing("")
        Using c = q.CreateConnection()
            c.Open()
            ' Three rows are inserted: a full one, one with no x and one with no z.
            For Each sql As String In {"CREATE TABLE p(x REAL, y REAL, z REAL)", "INSERT INTO p VALUES (1.5, 2, 3)", "INSERT INTO p VALUES (NULL, 7, 8)", "INSERT INTO p VALUES (4, 5, NULL)"}
                Using cmd = c.CreateCommand() : cmd.CommandText = sql : cmd.ExecuteNonQuery() : End Using
            Next
            Using cmd = c.CreateCommand()
                cmd.CommandText = q.QueryString
                Using r = cmd.ExecuteReader()
                    ' The row with a NULL x is skipped without a message.
                    Assert.Empty(MessagesFrom(Sub() Utilities.Points.AddDBPoints(r, q.PointParameters)))
                End Using
            End Using
        End Using
        ' Only two points result, and the row without z takes the default 9.5.
        Assert.Equal({New Point3d(1.5, 2, 3), New Point3d(4, 5, 9.5)}, InModel(Of DBPoint)(doc.Database).Select(Function(d) d.Position).ToArray())
    End Sub

    <Fact>
    Public Sub AddDBPointsErrorCommitsNothing()
        Dim doc As Document = OpenDrawing("")
        ' The second row's x cannot be read as a number.
        Dim r = Rows("x,y,z", "1,2,3", "abc,2,3")
        ' The bad row produces exactly one message, and no row is committed, not even the valid
        ' first one.
        Assert.Single(MessagesFrom(Sub() Utilities.Points.AddDBPoints(r, P)))
        Assert.Empty(InModel(Of DBPoint)(doc.Database))
    End Sub

    <Fact>
    Public Sub AddCivil3DPointsStyleAndGroups()
        ' The drawing already holds point number 5 and two groups, and Survey already includes
        ' numbers 1-5.
        OpenDrawing("<AeccPoint handle='20' number='5' position='0,0,0'/><AeccPointGroup handle='21' name='Trees'/><AeccPointGroup handle='22' name='Survey' includeNumbers='1-5'/>")
        ' The first batch carries the Tree label style and goes into Trees; its first row has an
        ' empty z.
        Assert.Empty(MessagesFrom(Sub() Utilities.Points.AddCivil3DPoints(Rows("x,y,z", "10,20,", "11,21,4"), P, "Trees", "Tree")))
        ' The second batch has no style and contains a row with a NULL x, which is skipped.
        Assert.Empty(MessagesFrom(Sub() Utilities.Points.AddCivil3DPoints(Rows("x,y,z", "12,22,1", "-,1,1", "13,23,2"), P, "Survey")))
        Dim doc As Autodesk.AECC.Interop.UiLand.AeccDocument = Utilities.GetAeccApplication().ActiveDocument
        Dim pts = doc.Points.Cast(Of AeccPoint)().OrderBy(Function(x) x.Number).ToList()
        ' New points are numbered after the existing 5: 6 and 7 come from the first batch, and 8
        ' and 9 from the second, because the skipped row takes no number.
        Assert.Equal({5, 6, 7, 8, 9}, pts.Select(Function(x) x.Number).ToArray())
        ' Point 6 received the default elevation 9.5 for its empty z.
        Assert.Equal({10.0, 20, 9.5}, {pts(1).Easting, pts(1).Northing, pts(1).Elevation})
        Assert.Equal({13.0, 23, 2}, {pts(4).Easting, pts(4).Northing, pts(4).Elevation})
        ' Only the first batch's points carry a label style; the existing point and the second
        ' batch have none.
        Assert.Equal({"", "Tree", "Tree", "", ""}, pts.Select(Function(x) CStr(x.LabelStyle)).ToArray())
        Assert.Equal("6,7,", doc.PointGroups.Item("Trees").QueryBuilder.IncludeNumbers)
        ' New numbers are appended to a group's existing include list, each followed by a comma.
        Assert.Equal("1-5,8,9,", doc.PointGroups.Item("Survey").QueryBuilder.IncludeNumbers)
    End Sub

    <Fact>
    Public Sub AddBlocksFillsMappedAttributes()
        ' The TREE block holds a point and two attribute definitions, at (2,1,0) and (0,-1,0.5)
        ' relative to the block; the first has height 0.5.
        Dim doc As Document = OpenDrawing("<BlockTableRecord handle='20' owner='1' name='TREE'/><DBPoint handle='21' owner='20' position='0,0,0'/>" &
            "<AttributeDefinition handle='22' owner='20' position='2,1,0' tag='SPECIES' height='0.5'/><AttributeDefinition handle='23' owner='20' position='0,-1,0.5' tag='HEIGHT'/>")
        Dim map As New Specialized.NameValueCollection From {{"SPECIES", "kind"}, {"HEIGHT", "h"}}
        ' Four rows: a complete one, one with an empty x, one with a NULL z and one with a NULL
        ' kind.
        Dim r = Rows("x,y,z,kind,h", "100,50,0,Oak,12", ",3,1,Elm,4", "200,80,-,Ash,7", "300,90,1,-,5")
        Assert.Empty(MessagesFrom(Sub() Utilities.Points.AddBlocks(r, P, "TREE", map)))
        Dim refs = InModel(Of BlockReference)(doc.Database)
        ' The empty-x row gives no block, and the NULL z becomes 9.5.
        Assert.Equal({New Point3d(100, 50, 0), New Point3d(200, 80, 9.5), New Point3d(300, 90, 1)}, refs.Select(Function(b) b.Position).ToArray())
        Dim atts = refs.Select(Function(b) b.AttributeCollection.Select(Function(id) CType(doc.Database.TransactionManager.GetObject(id, OpenMode.ForRead), AttributeReference)).ToList()).ToList()
        Assert.Equal({"SPECIES=Oak", "HEIGHT=12"}, atts(0).Select(Function(a) a.Tag & "=" & a.TextString).ToArray())
        Assert.Equal({"SPECIES=Ash", "HEIGHT=7"}, atts(1).Select(Function(a) a.Tag & "=" & a.TextString).ToArray())
        ' A row without a species still gets its block and its height.
        Assert.Equal({"HEIGHT=5"}, atts(2).Select(Function(a) a.Tag & "=" & a.TextString).ToArray())
        ' Attribute positions are the definition offsets added to the insertion point. For the
        ' first block, 100 + 2, 50 + 1 and 0 + 0 give (102,51,0); for the second, 80 - 1 and 9.5 +
        ' 0.5 give (200,79,10).
        Assert.Equal({New Point3d(102, 51, 0), New Point3d(100, 49, 0.5)}, atts(0).Select(Function(a) a.Position).ToArray())
        Assert.Equal({New Point3d(202, 81, 9.5), New Point3d(200, 79, 10)}, atts(1).Select(Function(a) a.Position).ToArray())
        ' The height comes from the attribute definition.
        Assert.Equal(0.5, atts(0)(0).Height)
    End Sub

End Class
