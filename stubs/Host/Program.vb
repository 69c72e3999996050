' Stand-in for the AutoCAD host program: opens a drawing file (the stand-in's XML format) as the
' active document, loads a plug-in assembly, runs the command (CommandMethod attribute) named on
' the command line or typed at the "Command:" prompt, answers the command's prompts from standard
' input, and saves the drawing back to its file when the command ends.
'   AcadHost <drawing file> <plug-in assembly> [command]
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

Module Program

    <STAThread>
    Function Main(ByVal args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: AcadHost <drawing file> <plug-in assembly> [command]")
            Return 2
        End If
        Dim doc As Document = Application.DocumentManager.Open(args(0))
        Dim folder As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(args(1)))
        ' The plug-in's own dependencies are found in its folder.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve,
            Function(sender, e)
                Dim file As String = IO.Path.Combine(folder, New AssemblyName(e.Name).Name & ".dll")
                Return If(IO.File.Exists(file), Assembly.LoadFrom(file), Nothing)
            End Function
        Dim plugin As Assembly = Assembly.LoadFrom(args(1))

        Dim name As String = If(args.Length > 2, args(2), Nothing)
        If name Is Nothing Then
            Console.Write("Command: ")
            name = If(Console.ReadLine(), "").Trim()
        End If
        Dim command As MethodInfo = (From t In plugin.GetTypes() From m In t.GetMethods()
                                     Let a = m.GetCustomAttribute(Of CommandMethodAttribute)()
                                     Where a IsNot Nothing AndAlso String.Equals(a.GlobalName, name, StringComparison.OrdinalIgnoreCase)
                                     Select m).FirstOrDefault()
        If command Is Nothing Then
            Console.Error.WriteLine("Unknown command """ & name & """.")
            Return 1
        End If
        command.Invoke(If(command.IsStatic, Nothing, Activator.CreateInstance(command.DeclaringType)), Nothing)
        doc.Database.SaveAs(args(0), DwgVersion.AC1021)
        Console.WriteLine()
        Console.WriteLine("Saved " & args(0))
        Return 0
    End Function

End Module
