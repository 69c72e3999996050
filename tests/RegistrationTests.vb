Imports Microsoft.Win32
Imports Fenritia.Security

Public Class RegistrationTests
    ''' <summary>
    ''' The registry values this test class may change; they are saved beforehand and restored
    ''' afterwards.
    ''' </summary>
    Private Shared ReadOnly Names As String() = {"Name", "Company", "EmailAddress", "LicenseNumber", "RegistrationCode", "InstallDir"}

    ''' <summary>Opened anew for each use: under Mono, closing one handle to a key voids the others.</summary>
    Private Shared Function Key() As RegistryKey
        Return Registry.LocalMachine.CreateSubKey("Software\Fenritia\IntersectionBuilder")
    End Function

    <Fact>
    Public Sub CodeBlockKeepsKey()
        ' The longer second key shows that a new value replaces the old one completely, whatever
        ' its length.
        Dim code As New RegistrationCode With {.ApplicationKey = "Intersection Builder v1|Ann|Acme"}
        Assert.Equal("Intersection Builder v1|Ann|Acme", code.ApplicationKey)
        code.ApplicationKey = "Intersection Builder v1|Ann Lee-Whitfield|Acme Civil Engineering Consultants"
        Assert.Equal("Intersection Builder v1|Ann Lee-Whitfield|Acme Civil Engineering Consultants", code.ApplicationKey)
    End Sub

    <Fact>
    Public Sub DetailsKeptInRegistry()
        ' Snapshots each value first, with Nothing where the value does not exist, so the Finally
        ' block can undo the test.
        Dim old As Object() = Names.Select(Function(n) Key().GetValue(n)).ToArray()
        Try
            ' Setting the properties writes them to the registry, as shown by a second, separate
            ' instance reading the same values back.
            Dim info As New RegistrationInfo With {.Name = "Ann Lee", .Company = "Acme", .EmailAddress = "ann@acme.test", .LicenseNumber = "L-1001", .RegistrationCode = "ABCD-1234"}
            Dim back As New RegistrationInfo
            Assert.Equal({"Ann Lee", "Acme", "ann@acme.test", "L-1001", "ABCD-1234"}, {back.Name, back.Company, back.EmailAddress, back.LicenseNumber, back.RegistrationCode})
            Dim dir As String = IO.Path.GetDirectoryName(GetType(Fenritia.IntersectionBuilder.IntersectionBuilderCommand).Assembly.Location) & IO.Path.DirectorySeparatorChar
            Key().SetValue("InstallDir", dir)
            Assert.Equal(dir, back.InstallationDirectory)
            ' With InstallDir set to the assembly's folder, the key joins the product prefix, the
            ' name and the company with bars.
            Assert.Equal("Intersection Builder v1|Ann Lee|Acme", back.ApplicationKey)
            Key().SetValue("InstallDir", IO.Path.GetTempPath())
            ' With InstallDir pointing at the temp folder instead, the key is cut down to its
            ' prefix.
            Assert.Equal("Intersection Builder v", back.ApplicationKey)
        Finally
            For i As Integer = 0 To Names.Length - 1
                ' Values that were absent before are deleted again; passing False stops a missing
                ' value from raising an error.
                If old(i) Is Nothing Then Key().DeleteValue(Names(i), False) Else Key().SetValue(Names(i), old(i))
            Next
        End Try
    End Sub

End Class
