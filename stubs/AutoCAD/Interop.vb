' Stand-in for the AutoCAD host (Autodesk.AutoCAD.Interop and .Interop.Common): the COM-style
' application object, its document utility, and the lightweight polyline as COM objects see it
' (Handle as a hexadecimal string). GetInterfaceObject makes the class whose ProgId attribute fits.
Imports System.Runtime.InteropServices

Namespace Autodesk.AutoCAD.Interop

    Public Class AcadApplication
        Public ReadOnly Property ActiveDocument As AcadDocument
            Get
                Return New AcadDocument()
            End Get
        End Property

        Public Function GetInterfaceObject(ByVal progId As String) As Object
            Return CreateByProgId(progId)
        End Function

        ''' <summary>Creates the stand-in class whose ProgId attribute is the given ProgID.</summary>
        Friend Shared Function CreateByProgId(ByVal progId As String) As Object
            For Each t As Type In GetType(AcadApplication).Assembly.GetTypes()
                Dim a = CType(Attribute.GetCustomAttribute(t, GetType(ProgIdAttribute)), ProgIdAttribute)
                If a IsNot Nothing AndAlso a.Value = progId Then Return Activator.CreateInstance(t)
            Next
            Throw New COMException("Problem in loading application: " & progId)
        End Function
    End Class

    Public Class AcadDocument
        Public ReadOnly Property Utility As New AcadUtility
    End Class

    Public Class AcadUtility
        Public Sub Prompt(ByVal message As String)
            Console.Write(message)
        End Sub
    End Class

End Namespace

Namespace Autodesk.AutoCAD.Interop.Common

    Public Enum AcExtendOption
        acExtendNone = 0
        acExtendThisEntity = 1
        acExtendOtherEntity = 2
        acExtendBoth = 3
    End Enum

    Public Class AcadLWPolyline
        Inherits DatabaseServices.Polyline
        Public Shadows ReadOnly Property Handle As String
            Get
                Return m_Handle.ToString("X")
            End Get
        End Property
        Public Sub Delete()
            [Erase]()
        End Sub
    End Class

End Namespace
