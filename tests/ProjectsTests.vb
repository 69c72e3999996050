Imports System.Collections.Specialized
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AECC.Interop.Land
Imports Fenritia.Civil3D.Projects

''' <summary>
''' Tests the data shortcut list file, its lookups and folder tree, object type names, and the
''' reading of project management settings from the roamable root.
''' </summary>
Public Class ProjectsTests

    Private Shared Function Shortcuts() As DataShortcutList
        ' A unique temp file for each call keeps tests from reading each other's saved lists.
        Dim list As New DataShortcutList(IO.Path.Combine(IO.Path.GetTempPath(), "ib-test-" & Guid.NewGuid().ToString("N") & ".xml")) With {.ProjectDescription = "Main St upgrade"}
        ' Handles above 32 bits check that the full 64-bit value is kept. FG shares Main's handle
        ' but not its file id, and Top shares FG's file id but not its handle.
        list.Add(New DataShortcut("Surfaces/Site/EG.dwg", "EG", DataShortcut.SurfaceTypeName, New Handle(&H180000001L), 7, New Handle(&H280000003L)))
        list.Add(New DataShortcut("Alignments\Main.dwg", "Main", DataShortcut.AlignmentTypeName, New Handle(&H2A), 8, New Handle(&H1F)))
        list.Add(New DataShortcut("Surfaces\FG.dwg", "FG", DataShortcut.SurfaceTypeName, New Handle(&H2A), 9, New Handle(&H1F)))
        list.Add(New DataShortcut("Top.dwg", "Top", DataShortcut.ProfileTypeName, New Handle(&H2B), 9, New Handle(&H1F)))
        Return list
    End Function

    <Fact>
    Public Sub ShortcutListSavesAndLoads()
        Dim saved As DataShortcutList = Shortcuts()
        saved.Save()
        Dim list As New DataShortcutList(saved.FileName)
        list.Load()
        Assert.Equal("Main St upgrade", list.ProjectDescription)
        Assert.Equal(4, list.List.Count)
        Dim eg As DataShortcut = list.List(0)
        Assert.True(eg.IsValid)
        ' The shortcut name is the file path, with forward slashes turned into backslashes,
        ' followed by a colon and the object name.
        Assert.Equal("Surfaces\Site\EG.dwg:EG", eg.ShortcutName)
        Assert.Equal("Surfaces\Site\EG.dwg", eg.FileName)
        Assert.Equal("AeccDbSurfaceTin", eg.ObjectType)
        Assert.Equal("EG", eg.ObjectName)
        Assert.Equal(&H180000001L, eg.ObjectHandle.Value)
        Assert.Equal(7L, eg.FileId)
        Assert.Equal(&H280000003L, eg.ParentHandle.Value)
        Assert.Equal("Top.dwg:Top", CType(list.List(3), DataShortcut).ShortcutName)
        list.FileName = IO.Path.ChangeExtension(saved.FileName, ".2.xml")
        list.Save()
        ' Saving the reloaded list under another name produces identical text, so a load followed
        ' by a save loses nothing and writes in a fixed form.
        Assert.Equal(IO.File.ReadAllText(saved.FileName), IO.File.ReadAllText(list.FileName))

        Dim empty As New DataShortcutList(saved.FileName) With {.ProjectDescription = "New project"}
        empty.Save()
        list.FileName = saved.FileName
        ' Loading into the same list object replaces its description and entries rather than
        ' adding to them.
        list.Load()
        Assert.Equal("New project", list.ProjectDescription)
        Assert.Empty(list.List)
    End Sub

    <Fact>
    Public Sub ListRefusesDuplicatesAndFinds()
        Dim list As DataShortcutList = Shortcuts()
        ' The new entry differs in type and in slash style, but its shortcut name normalises to
        ' the existing Alignments\Main.dwg:Main. It is therefore refused, and the count stays at
        ' 4.
        Dim ex = Assert.Throws(Of Exception)(Sub() list.Add(New DataShortcut("Alignments/Main.dwg", "Main", DataShortcut.ProfileTypeName, New Handle(1), 1, New Handle(1))))
        Assert.Equal("Duplicate shortcut name", ex.Message)
        Assert.Equal(4, list.List.Count)
        Assert.True(list.Contains("Surfaces\FG.dwg:FG"))
        Assert.False(list.Contains("Surfaces\FG.dwg:EG"))
        Assert.True(list.Contains(DataShortcut.AlignmentTypeName, "Main"))
        Assert.False(list.Contains(DataShortcut.SurfaceTypeName, "Main"))
        ' The lookup needs both the file id and the handle: handle 2A is shared by Main and FG,
        ' and file id 9 picks FG.
        Assert.Same(list.List(2), list.Find(9, New Handle(&H2A)))
        Assert.Null(list.Find(9, New Handle(&H2C)))
        Assert.Same(list.List(1), list.Find("Alignments\Main.dwg:Main"))
        ' Lookup by name needs the full shortcut name; the object name alone finds nothing.
        Assert.Null(list.Find("Main"))
        Assert.Same(list.List(3), list.Find(DataShortcut.ProfileTypeName, "Top"))
        ' Lookup by type and object name must match both.
        Assert.Null(list.Find(DataShortcut.SurfaceTypeName, "Top"))
    End Sub

    <Fact>
    Public Sub DirectoryStructureNestsFolders()
        ' Folders are taken from each file path in first-seen order and nested by level. Files
        ' themselves add no key, so Top.dwg at the root adds nothing.
        Dim tree As OrderedDictionary = Shortcuts().GetDirectoryStructure()
        Assert.Equal({"Surfaces", "Alignments"}, tree.Keys.Cast(Of String)())
        Dim surfaces As OrderedDictionary = tree("Surfaces")
        Assert.Equal({"Site"}, surfaces.Keys.Cast(Of String)())
        ' Site holds only a file, so its dictionary is empty.
        Assert.Equal(0, CType(surfaces("Site"), OrderedDictionary).Count)
        Assert.Equal(0, CType(tree("Alignments"), OrderedDictionary).Count)
    End Sub

    <Fact>
    Public Sub ObjectTypeNames()
        Assert.Equal("AeccDbSurfaceTin", DataShortcut.GetObjectTypeName(New AeccSurface))
        Assert.Equal("AeccDbVAlignment", DataShortcut.GetObjectTypeName(New AeccProfile))
        Assert.Equal("AeccDbAlignment", DataShortcut.GetObjectTypeName(New AeccAlignment))
        Assert.Equal("AeccDbNetwork", DataShortcut.GetObjectTypeName(New Autodesk.AECC.Interop.Pipe.AeccPipeNetwork))
        ' An object whose type has no mapped name gives an empty string.
        Assert.Equal("", DataShortcut.GetObjectTypeName(New AeccParcel))
    End Sub

    <Fact>
    Public Sub ProjectManagementReadsRoamableRoot()
        Dim root As String = IO.Path.Combine(IO.Path.GetTempPath(), "ib-test-" & Guid.NewGuid().ToString("N"))
        ' Builds a Project Management folder under a temporary root, holding the three files the
        ' reader takes its values from.
        Dim folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(root, "Project Management")).FullName
        IO.File.WriteAllText(IO.Path.Combine(folder, "WorkingFolders.xml"),
            "<?xml version='1.0'?>" & vbLf & "<WorkingFolders>" & vbLf & " <Folder>" & vbLf & "  <VirtualPath>/Projects/</VirtualPath>" & vbLf &
            "  <PhysicalPath>C:\Civil 3D Projects\</PhysicalPath>" & vbLf & " </Folder>" & vbLf & "</WorkingFolders>")
        IO.File.WriteAllText(IO.Path.Combine(folder, "ProjectsSelectInfo.xml"),
            "<ProjectsSelectInfo>" & vbLf & " <Server name='vault1' activeProjectID='42'>" & vbLf & "  <Vault name='Roads'/>" & vbLf & " </Server>" & vbLf & "</ProjectsSelectInfo>")
        IO.File.WriteAllText(IO.Path.Combine(folder, "Login.xml"),
            "<LoginPreferences>" & vbLf & " <DefaultLogin>" & vbLf & "  <UserName>jsmith</UserName>" & vbLf & "  <Server>vault1</Server>" & vbLf &
            "  <VaultName>Roads</VaultName>" & vbLf & " </DefaultLogin>" & vbLf & "</LoginPreferences>")
        ' The previous value is kept so Finally can restore it for other tests.
        Dim old As String = Environment.GetEnvironmentVariable("ACAD_ROAMABLE_ROOT")
        Environment.SetEnvironmentVariable("ACAD_ROAMABLE_ROOT", root)
        Try
            ' The values are read when the object is constructed, with no Load call needed.
            Dim info As New ProjectManagementInfo
            Assert.Equal("/Projects/", info.VirtualPath)
            Assert.Equal("C:\Civil 3D Projects\", info.PhysicalPath)
            Assert.Equal(42L, info.ActiveProjectID)
            Assert.Equal("jsmith", info.UserName)
            Assert.Equal("vault1", info.ActiveServer)
            Assert.Equal("Roads", info.ActiveVaultName)
            ' Written without whitespace, the reader already stands on Server after its parent.
            IO.File.WriteAllText(IO.Path.Combine(folder, "ProjectsSelectInfo.xml"),
                "<ProjectsSelectInfo><Server name='VAULTSRV' activeProjectID='31'><Project name='Ring Road' /></Server></ProjectsSelectInfo>")
            ' Load reads the files again after they have changed.
            info.Load()
            Assert.Equal(31L, info.ActiveProjectID)
        Finally
            Environment.SetEnvironmentVariable("ACAD_ROAMABLE_ROOT", old)
        End Try
    End Sub

End Class
