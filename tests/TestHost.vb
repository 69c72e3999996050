Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices

''' <summary>
''' What the tests share: drawing files written by hand and opened as the host's active document,
''' the host's prompts answered, and the message boxes that the code shows read and closed.
''' </summary>
Public Module TestHost

    ''' <summary>A site with two roadways crossing at (200,200): Main Street running east
    ''' (grade +2%, 100 at station 0) and Oak Avenue running north (grade -1%, 106 at station 0).</summary>
    Public Const CrossingRoadways As String =
        "<AeccSite handle='10' name='Downtown'/>" &
        "<AeccAlignment handle='11' owner='10' name='Main Street'><Tangent start='0,200' end='400,200'/></AeccAlignment>" &
        "<AeccProfile handle='12' owner='11' name='Main Street FG'><PVI station='0' elevation='100'/><PVI station='400' elevation='108'/></AeccProfile>" &
        "<AeccAlignment handle='13' owner='10' name='Oak Avenue'><Tangent start='200,0' end='200,400'/></AeccAlignment>" &
        "<AeccProfile handle='14' owner='13' name='Oak Avenue FG'><PVI station='0' elevation='106'/><PVI station='400' elevation='102'/></AeccProfile>"

    ''' <summary>Writes a drawing file holding the default tables and the given objects.</summary>
    Public Function WriteDrawing(ByVal objectsXml As String) As String
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "ib-test-" & Guid.NewGuid().ToString("N") & ".xml")
        IO.File.WriteAllText(path, "<Drawing blockTable='1' namedObjects='3' nextHandle='100'>" &
            "<BlockTable handle='1'/><BlockTableRecord handle='2' owner='1' name='*Model_Space'/><DBDictionary handle='3'/>" &
            objectsXml & "</Drawing>")
        Return path
    End Function

    ''' <summary>Writes the drawing file and opens it as the active document, as the host does.</summary>
    Public Function OpenDrawing(ByVal objectsXml As String) As Document
        Return Application.DocumentManager.Open(WriteDrawing(objectsXml))
    End Function

    ''' <summary>The host's prompts read these lines, one answer a line.</summary>
    Public Sub Answer(ByVal ParamArray lines As String())
        Console.SetIn(New IO.StringReader(String.Join(vbLf, lines) & vbLf))
    End Sub

    ''' <summary>Runs the action, closing each message box it shows; returns their texts.</summary>
    Public Function MessagesFrom(ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
                    If f.GetType().Name = "MessageBoxForm" Then
                        texts.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                        f.Close()
                    End If
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
        Return texts
    End Function

End Module
