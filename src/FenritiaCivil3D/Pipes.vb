' Reads pipe sizes and end elevations from late-bound Civil 3D pipe network objects and moves pipe
' ends so that inverts match at a structure. GetHeight supplies a size in drawing units, and every
' invert function treats an end point's Z as the pipe centre, subtracting half that size. Flow
' direction decides which end is upstream and which pipe leaves a structure. MatchInverts chains
' GetPipeOut, InvertAtStructure and SetInvert to read one pipe's invert and write it onto others.
Imports Autodesk.AutoCAD.Runtime
Imports Aecc = Autodesk.AECC.Interop
Partial Public Class Utilities
    Public Class Pipes

#Region "Get Inverts"

        ''' <summary>
        ''' Tries the "PID" part data field first and falls back to "PIH"; when neither exists,
        ''' sField stays Nothing and reading its Tag throws. A value in inches is divided by 12, so
        ''' a tag of 18 with units "inch" returns 1.5; any other units string leaves the value
        ''' unchanged.
        ''' </summary>
        Public Shared Function GetHeight(ByVal pipe As Object) As Double
            Dim prtdatarec As Aecc.Pipe.AeccPartDataRecord = pipe.PartDataRecord
            Dim sField As Aecc.Pipe.AeccPartDataField
            sField = prtdatarec.Find("PID")
            If sField Is Nothing Then
                sField = prtdatarec.Find("PIH")
            End If
            Dim dValue As Double = CDbl(sField.Tag)
            If sField.Units = "inch" Then
                dValue = dValue / 12
            End If
            Return dValue

        End Function


        Public Shared Function StartInvert(ByVal pipe As Object) As Double
            ' With a start point Z of 100.0 and a height of 1.5, the invert is 100.0 - 0.75 =
            ' 99.25.
            Dim dheight As Double = (GetHeight(pipe)) / 2
            Return pipe.StartPoint.Z - dheight
        End Function

        Public Shared Function EndInvert(ByVal pipe As Object) As Double
            Dim dheight As Double = (GetHeight(pipe)) / 2
            Return pipe.EndPoint.Z - dheight
        End Function

        ''' <summary>
        ''' Every flow direction other than DownstreamToUpstream, not only UpstreamToDownstream,
        ''' counts the start point as upstream.
        ''' </summary>
        Public Shared Function UpstreamInvert(ByVal pipe As Object) As Double
            Dim iFlowDir As Aecc.Pipe.AeccPipeFlowDirection = pipe.FlowDirection
            If iFlowDir = Aecc.Pipe.AeccPipeFlowDirection.aeccPipeFlowDownstreamToUpstream Then
                Return EndInvert(pipe)
            Else
                Return StartInvert(pipe)
            End If
        End Function

        Public Shared Function DownstreamInvert(ByVal pipe As Object) As Double
            Dim iFlowDir As Aecc.Pipe.AeccPipeFlowDirection = pipe.FlowDirection
            If iFlowDir = Aecc.Pipe.AeccPipeFlowDirection.aeccPipeFlowDownstreamToUpstream Then
                Return StartInvert(pipe)
            Else
                Return EndInvert(pipe)
            End If
        End Function

        ''' <summary>
        ''' The scan over the structure's connections confirms that the pipe is attached there, and
        ''' the pipe's own start or end structure then picks which end's invert to return. A pipe
        ''' that is listed but names neither end as this structure stops the loop and gets the same
        ''' exception as an absent pipe.
        ''' </summary>
        Public Shared Function InvertAtStructure(ByVal pipe As Object, ByVal struc As Object) As Double
            Dim icount As Integer = struc.ConnectedPipesCount
            For i = 0 To icount - 1
                Dim cpipe As Aecc.Pipe.AeccPipe = struc.ConnectedPipe(i)
                If cpipe Is pipe Then
                    If pipe.StartStructure Is struc Then
                        Return StartInvert(pipe)
                    ElseIf pipe.EndStructure Is struc Then
                        Return EndInvert(pipe)
                    Else
                        Exit For
                    End If
                End If
            Next
            Throw New System.Exception("Pipe and structure not connected")
        End Function

        ''' <summary>
        ''' Returns the first connected pipe, in connection order, whose flow leaves the structure:
        ''' one that starts here flowing upstream to downstream, or one that ends here flowing
        ''' downstream to upstream. Pipes with any other flow direction never match, and Nothing
        ''' means none qualified.
        ''' </summary>
        Public Shared Function GetPipeOut(ByVal struc As Object) As Object
            Dim icount As Integer = struc.ConnectedPipesCount
            For i = 0 To icount - 1
                Dim pipe As Aecc.Pipe.AeccPipe = struc.ConnectedPipe(i)
                If pipe.StartStructure Is struc AndAlso pipe.FlowDirection = Aecc.Pipe.AeccPipeFlowDirection.aeccPipeFlowUpstreamToDownstream Then
                    Return pipe
                ElseIf pipe.EndStructure Is struc AndAlso pipe.FlowDirection = Aecc.Pipe.AeccPipeFlowDirection.aeccPipeFlowDownstreamToUpstream Then
                    Return pipe
                End If
            Next
            Return Nothing
        End Function
#End Region

#Region "Set Inverts"
        'Modifies the Z value of the start or end point of a pipe to achieve the given invert
        Public Shared Sub SetInvert(ByVal Struct As Object, ByVal Pipe As Object, ByVal Invert As Double, ByVal Method As MatchInvertMethodEnum)
            ' Half the height turns the wanted invert into the centreline Z written to the end
            ' point.
            Dim dHt As Double = (GetHeight(Pipe) / 2)
            Dim dPipeLength As Double = Pipe.Length2D
            If (Method = MatchInvertMethodEnum.HoldSlope) Then
                ' The slope comes from the current ends before either is moved. For a 100-unit
                ' pipe from Z 10 to Z 9 the slope is -0.01; with the structure at the start,
                ' Invert 8 and height 1, the start becomes 8.5 and the end 8.5 - 1 = 7.5. A zero
                ' Length2D gives a NaN or infinite slope rather than an error.
                Dim Slope As Double = (Pipe.EndPoint.Z - Pipe.StartPoint.Z) / dPipeLength
                If Pipe.StartStructure Is Struct Then
                    Pipe.StartPoint.Z = Invert + dHt
                    Pipe.EndPoint.Z() = Invert + (Slope * dPipeLength) + dHt
                Else
                    Pipe.EndPoint.Z() = Invert + dHt
                    Pipe.StartPoint.Z = Invert - (Slope * dPipeLength) + dHt
                End If
            Else
                ' Only the end at the structure moves, so the slope changes. Any pipe whose start
                ' structure is not Struct is handled as if it were attached at its end.
                If Pipe.StartStructure Is Struct Then
                    Pipe.StartPoint.Z() = Invert + dHt
                Else
                    Pipe.EndPoint.Z() = Invert + dHt
                End If
            End If
        End Sub

        ''' <summary>
        ''' Selects whether MatchInverts changes the pipes coming into a structure or the one going
        ''' out.
        ''' </summary>
        Public Enum ModifyInvertEnum
            InvertIn
            InvertOut
        End Enum

        ''' <summary>
        ''' Selects whether SetInvert moves the far end along with the near one (HoldSlope) or
        ''' leaves it in place (HoldElevation).
        ''' </summary>
        Public Enum MatchInvertMethodEnum
            HoldSlope
            HoldElevation
        End Enum

        'Finds the pipe attached to the given structure and calls the SetInvert method
        Public Shared Sub MatchInverts(ByVal Struct As Object, ByVal InvertToModify As ModifyInvertEnum, ByVal ModifyMethod As MatchInvertMethodEnum, ByVal Value As Double)
            ' For InvertIn, every other connected pipe takes the outgoing pipe's invert and Value
            ' is ignored. For InvertOut, only the outgoing pipe is set to Value. With no outgoing
            ' pipe, InvertIn ends in the "not connected" exception and InvertOut in its own.
            Dim CurrentPipe As Aecc.Pipe.AeccPipe = GetPipeOut(Struct)

            If (InvertToModify = ModifyInvertEnum.InvertIn) Then
                ' The target invert is read once, before any pipe is changed, so edits made in the
                ' loop cannot alter it.
                Dim InvertOfTargetPipeAtStructure = InvertAtStructure(CurrentPipe, Struct)

                For j As Integer = 0 To Struct.ConnectedPipesCount - 1
                    Dim ConnectedPipe As Aecc.Pipe.AeccPipe = Struct.ConnectedPipe(j)

                    ' The outgoing pipe is skipped because it supplies the reference invert.
                    If Not (ConnectedPipe Is CurrentPipe) Then
                        SetInvert(Struct, ConnectedPipe, InvertOfTargetPipeAtStructure, ModifyMethod)
                    End If
                Next
            Else
                If CurrentPipe Is Nothing Then
                    Throw New System.Exception("No pipe flows out of the structure")
                End If
                SetInvert(Struct, CurrentPipe, Value, ModifyMethod)
            End If


        End Sub

#End Region

    End Class
End Class
