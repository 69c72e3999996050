' Prompts the user at the command line and returns what was picked. SelectPoint and SelectObject
' wrap the Editor's point and entity prompts and return Nothing or ObjectId.Null when the prompt
' ends with any status other than OK. The profile view, alignment, structure and parcel selectors
' build on SelectObject. They turn the picked ObjectId into a Civil 3D COM object through
' AeccDocument.ObjectIdToObject, prompt again while the pick has the wrong type, and return
' Nothing on cancel. The first three write exception messages to the command line, while
' SelectParcel catches only AutoCAD runtime exceptions and stays silent.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices
Imports Acad = Autodesk.AutoCAD.Interop
Imports Autodesk.AECC.Interop
Imports Aecc = Autodesk.AECC.Interop
Partial Public Class Utilities
    Public Class Selection
        ''' <summary>
        ''' Returns a 3D Point selected by the user
        ''' </summary>
        ''' <param name="Prompt">String passed to the user.  e.g. Select a point</param>
        ''' <returns>Point array (x,y,z)</returns>
        Public Shared Function SelectPoint(ByRef Prompt As String)
            Dim ed As Editor = AcadApp.Application.DocumentManager.MdiActiveDocument.Editor
            Dim pt As Object = Nothing


            Try
                ' An OK result always sets pt, so the loop ends after one prompt either way; any
                ' other status, such as a cancel, leaves pt as Nothing.
                Do
                    Dim opts As New PromptPointOptions(Prompt)
                    Dim res As PromptPointResult = ed.GetPoint(opts)
                    If res.Status = PromptStatus.OK Then
                        ' ToArray gives the picked point as a three-element Double array of x, y
                        ' and z.
                        pt = res.Value.ToArray
                    Else
                        Exit Do
                    End If

                Loop Until Not IsNothing(pt)
            Catch ex As System.Exception
                ed.WriteMessage(ex.Message)
            End Try

            Return pt
        End Function
        ''' <summary>
        ''' Returns an object selected by the user 
        ''' </summary>
        ''' <returns>ObjectID</returns>
        Public Shared Function SelectObject(ByRef Prompt As String) As Autodesk.AutoCAD.DatabaseServices.ObjectId

            Dim ObjID As ObjectId = ObjectId.Null

            Dim ed As Editor = AcadApp.Application.DocumentManager.MdiActiveDocument.Editor
            ObjID = ObjectId.Null
            Try
                ' The id returned with an OK status is not Null, so one prompt ends the loop; with
                ' any other status the Null id is returned.
                Do
                    Dim opts As New PromptEntityOptions(Prompt)
                    Dim res As PromptEntityResult = ed.GetEntity(opts)
                    If res.Status = PromptStatus.OK Then
                        ObjID = res.ObjectId
                    Else
                        Exit Do
                    End If

                Loop Until ObjID <> ObjectId.Null
            Catch ex As System.Exception
                ed.WriteMessage(ex.Message)
            End Try

            Return ObjID
        End Function

        Public Shared Function SelectProfileView(ByRef Prompt As String)
            Dim AeccApp As Autodesk.AECC.Interop.UiLand.AeccApplication = Utilities.GetAeccApplication()
            Dim AeccDoc As Autodesk.AECC.Interop.UiLand.AeccDocument = AeccApp.ActiveDocument
            Dim ed As Editor = AcadApp.Application.DocumentManager.MdiActiveDocument.Editor
            Dim profileView As Aecc.Land.AeccProfileView = Nothing
            Try
                Do
                    ' Each pass prompts through SelectObject, so a cancel there arrives here as a
                    ' Null id.
                    Dim profileViewID As ObjectId = SelectObject(Prompt)
                    If profileViewID = ObjectId.Null Then
                        ' Exit Function skips the Return below, and the function's implicit
                        ' result, Nothing, is returned.
                        Exit Function
                    Else
                        ' OldId gives the id in the legacy integer form that the COM
                        ' ObjectIdToObject method takes.
                        Dim selectedObject = AeccDoc.ObjectIdToObject(profileViewID.OldId)
                        If TypeOf selectedObject Is Aecc.Land.AeccProfileView Then
                            profileView = selectedObject
                            ed.WriteMessage(vbCrLf & profileView.Name & " Selected" & vbCrLf)
                        Else
                            ' A wrong object type leaves profileView as Nothing, so the user is
                            ' asked again.
                            ed.WriteMessage(vbCrLf & "Error: Selected object is not a profile view.")
                        End If
                    End If
                Loop Until Not IsNothing(profileView)
            Catch ex As System.Exception
                ' An exception ends the prompting; its message is written, and whatever
                ' profileView holds, Nothing unless it was already set, is returned.
                ed.WriteMessage(ex.Message)
            End Try
            Return profileView
        End Function

        'Select alignment from drawing
        Public Shared Function SelectAlignment(ByRef Prompt As String)
            Dim AeccApp As Autodesk.AECC.Interop.UiLand.AeccApplication = Utilities.GetAeccApplication()
            Dim AeccDoc As Autodesk.AECC.Interop.UiLand.AeccDocument = AeccApp.ActiveDocument
            Dim ed As Editor = AcadApp.Application.DocumentManager.MdiActiveDocument.Editor
            Dim align As Aecc.Land.AeccAlignment = Nothing
            Try
                Do
                    ' Follows the same flow as SelectProfileView: a cancel returns Nothing and a
                    ' pick of the wrong type prompts again.
                    Dim alignID As ObjectId = SelectObject(Prompt)
                    If alignID = ObjectId.Null Then
                        Exit Function
                    Else
                        Dim selectedObject = AeccDoc.ObjectIdToObject(alignID.OldId)
                        If TypeOf selectedObject Is Aecc.Land.AeccAlignment Then
                            align = selectedObject
                            ed.WriteMessage(vbCrLf & align.Name & " Selected" & vbCrLf)
                        Else
                            ed.WriteMessage(vbCrLf & "Error: Selected object is not an alignment.")
                        End If
                    End If
                Loop Until Not IsNothing(align)
            Catch ex As System.Exception
                ed.WriteMessage(ex.Message)
            End Try
            Return align
        End Function

        Public Shared Function SelectStructure(ByRef Prompt As String)
            Dim AeccApp As Autodesk.AECC.Interop.UiLand.AeccApplication = Utilities.GetAeccApplication()
            Dim AeccDoc As Autodesk.AECC.Interop.UiLand.AeccDocument = AeccApp.ActiveDocument
            Dim ed As Editor = AcadApp.Application.DocumentManager.MdiActiveDocument.Editor
            ' Only an AeccStructure from a pipe network ends the loop.
            Dim struc As Aecc.Pipe.AeccStructure = Nothing
            Try
                Do
                    Dim strucID As ObjectId = SelectObject(Prompt)
                    If strucID = ObjectId.Null Then
                        Exit Function
                    Else
                        Dim selectedObject = AeccDoc.ObjectIdToObject(strucID.OldId)
                        If TypeOf selectedObject Is Aecc.Pipe.AeccStructure Then
                            struc = selectedObject
                            ed.WriteMessage(vbCrLf & struc.Name & " Selected" & vbCrLf)
                        Else
                            ed.WriteMessage(vbCrLf & "Error: Selected object is not a structure.")
                        End If
                    End If
                Loop Until Not IsNothing(struc)
            Catch ex As System.Exception
                ed.WriteMessage(ex.Message)
            End Try
            Return struc
        End Function
        ''' <summary>
        ''' Select a Civil 3D parcel 
        ''' </summary>
        ''' <returns>
        ''' aecc parcel
        ''' </returns>
        Public Shared Function SelectParcel(ByRef Prompt As String)
            Dim AeccApp As Autodesk.AECC.Interop.UiLand.AeccApplication = Utilities.GetAeccApplication()
            Dim AeccDoc As Autodesk.AECC.Interop.UiLand.AeccDocument = AeccApp.ActiveDocument
            Dim ed As Editor = AcadApp.Application.DocumentManager.MdiActiveDocument.Editor
            ' prc is typed Object, so prc.Name below is resolved late-bound.
            Dim prc As Object = Nothing
            ' Only AutoCAD runtime exceptions are caught here, and they are ignored without a
            ' message; any other exception reaches the caller.
            Try

                Do
                    Dim prcID As ObjectId = SelectObject(Prompt)
                    If prcID = ObjectId.Null Then
                        Exit Function
                    Else
                        Dim selectedObject = AeccDoc.ObjectIdToObject(prcID.OldId)
                        If TypeOf selectedObject Is Aecc.Land.AeccParcel Then
                            prc = selectedObject
                            ed.WriteMessage(vbCrLf & prc.Name & " Selected" & vbCrLf)
                        Else
                            ed.WriteMessage(vbCrLf & "Error: Selected object is not a parcel.")
                        End If
                    End If
                Loop Until Not IsNothing(prc)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception  ' error is only generated by esc key, ignore

            End Try
            Return prc
        End Function
    End Class
End Class
