Imports System.Runtime.InteropServices

''' <summary>
''' A structure containing the parameters for inserting a csv points file into the drawing
''' </summary>
<StructLayoutAttribute(LayoutKind.Sequential)> Public Structure DBPointParameters
    ''' <summary>
    ''' X is east, Y north, Z elevation.
    ''' </summary>
    Dim XColumnName As String
    Dim YColumnName As String
    Dim ZColumnName As String
    ''' <summary>
    ''' Elevation given to points when the table supplies no Z value.
    ''' </summary>
    Dim DefaultZValue As Double
End Structure
