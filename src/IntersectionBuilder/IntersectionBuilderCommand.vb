Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Fenritia.Civil3D
Imports Fenritia.Civil3D.Forms

''' <summary>
''' The command the host runs: the Intersection Builder dialog on the active drawing, and on OK
''' each selected curb return created in it.
''' </summary>
Public Class IntersectionBuilderCommand

    <CommandMethod("IntersectionBuilder")>
    Public Sub IntersectionBuilder()
        Dim form As New IntersectionForm
        If form.ShowDialog() <> DialogResult.OK Then Return

        Dim db As Database = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
        Dim primary As New CurbReturn.IntersectionRoadway With {.Alignment = form.PrimaryAlignment, .Profile = form.PrimaryProfile}
        Dim secondary As New CurbReturn.IntersectionRoadway With {.Alignment = form.SecondaryAlignment, .Profile = form.SecondaryProfile}
        For Each params As CurbReturn.CurbReturnParameters In form.SelectedCurbReturns
            Dim cr As New CurbReturn
            cr.Create(db, primary, secondary, params, "0", "Standard", "Standard")
        Next
    End Sub

End Class
