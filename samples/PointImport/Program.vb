' The library example: fills the SQLite database that a saved point query reads (through the query's
' own ODBC connection) from a CSV file (name,x,y,z; an empty z takes the query's default Z), opens a
' drawing file on the AutoCAD stand-in, adds a DBPoint for each row the query returns
' (Utilities.Points.AddDBPoints) and saves the drawing. Run from the repository root:
'   mono samples/PointImport/bin/Debug/net48/PointImport.exe <query.xml> <points.csv> <drawing.xml> [<saved drawing.xml>]
Imports System.Data.Common
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Fenritia.Civil3D

Module Program

    Function Main(ByVal args As String()) As Integer
        If args.Length < 3 Then
            Console.Error.WriteLine("usage: PointImport <query.xml> <points.csv> <drawing.xml> [<saved drawing.xml>]")
            Return 2
        End If
        Dim query As New DBPointQuery
        query.Load(args(0))
        Using conn As DbConnection = query.CreateConnection()
            conn.Open()
            Execute(conn, "DROP TABLE IF EXISTS points")
            Execute(conn, "CREATE TABLE points (name TEXT, x REAL, y REAL, z REAL)")
            For Each line As String In IO.File.ReadAllLines(args(1)).Skip(1)
                Execute(conn, "INSERT INTO points VALUES (?, ?, ?, ?)", line.Split(","c))
            Next

            Dim doc As Document = Application.DocumentManager.Open(args(2))
            Dim before As Integer = CountPoints(doc.Database)
            Using cmd As DbCommand = conn.CreateCommand()
                cmd.CommandText = query.QueryString
                Using reader As DbDataReader = cmd.ExecuteReader()
                    Utilities.Points.AddDBPoints(reader, query.PointParameters)
                End Using
            End Using
            Dim after As Integer = CountPoints(doc.Database)
            Dim saved As String = If(args.Length > 3, args(3), args(2))
            doc.Database.SaveAs(saved, DwgVersion.AC1021)
            Console.WriteLine("Added {0} points ({1} DBPoints in model space before, {2} after); saved {3}", after - before, before, after, saved)
        End Using
        Return 0
    End Function

    ''' <summary>Runs the SQL with the values as parameters; an empty value is NULL.</summary>
    Private Sub Execute(ByVal conn As DbConnection, ByVal sql As String, ByVal ParamArray values As String())
        Using cmd As DbCommand = conn.CreateCommand()
            cmd.CommandText = sql
            For Each v As String In values
                Dim p As DbParameter = cmd.CreateParameter()
                p.Value = If(v = "", CObj(DBNull.Value), v)
                cmd.Parameters.Add(p)
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Function CountPoints(ByVal db As Database) As Integer
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            Return ms.Count(Function(id) TypeOf tr.GetObject(id, OpenMode.ForRead) Is DBPoint)
        End Using
    End Function

End Module
