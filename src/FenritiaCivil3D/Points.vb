' Reads coordinate rows from a forward-only DbDataReader and places something at each row: a
' DBPoint, a Civil 3D COGO point, or a block reference whose attributes take values from mapped
' columns. Each path passes its rows through GetCoordinates, which finds the columns by the names
' in DBPointParameters, skips rows lacking X or Y and fills in the default Z. The DBPoint and
' block paths add everything in one transaction committed after the last row. On any error they
' show a message box and dispose the uncommitted transaction, so none of their entities are kept.
' The COGO path adds points through COM one at a time, so points added before an error stay in the
' drawing. The reader is read to its end and is not closed here.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Aecc = Autodesk.AECC.Interop
Partial Public Class Utilities
    Public Class Points

        'Add DBPoints to the drawing
        Public Shared Sub AddDBPoints(ByVal reader As System.Data.Common.DbDataReader, ByVal params As DBPointParameters)
            ' Entities go into the model space of the active document's database.
            Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
            Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = db.TransactionManager
            Using ts As Transaction = tm.StartTransaction
                Try
                    Dim btable As BlockTable
                    Dim btr As BlockTableRecord
                    Dim tmpPoint As DBPoint

                    Dim xpoint As Object = Nothing
                    Dim ypoint As Object = Nothing
                    Dim zpoint As Object = Nothing

                    btable = tm.GetObject(db.BlockTableId, OpenMode.ForRead, False)
                    ' Model space is opened for write once, and every row's point is appended to
                    ' it.
                    btr = tm.GetObject(btable(BlockTableRecord.ModelSpace), OpenMode.ForWrite, False)

                    While reader.Read()
                        If Not GetCoordinates(reader, params, xpoint, ypoint, zpoint) Then
                            Continue While
                        End If

                        ' CDbl converts the strings and numbers that GetCoordinates leaves. Text
                        ' that is not a number throws, which ends the loop at the catch without a
                        ' commit.
                        Dim ptLoc As Point3d = New Point3d(CDbl(xpoint), CDbl(ypoint), CDbl(zpoint))
                        tmpPoint = New DBPoint(ptLoc)
                        btr.AppendEntity(tmpPoint)
                        ' Registering each new point with the transaction lets the commit keep it
                        ' and disposal discard it.
                        tm.AddNewlyCreatedDBObject(tmpPoint, True)
                    End While
                    ts.Commit()
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End Using
        End Sub

        ''' <summary>
        ''' Reads the three named columns into x, y and z by reference and returns False to make the
        ''' caller skip the row. Values stay as the reader gave them, except a missing Z.
        ''' </summary>
        Protected Shared Function GetCoordinates(ByVal reader As System.Data.Common.DbDataReader, ByVal params As DBPointParameters, ByRef x As Object, ByRef y As Object, ByRef z As Object) As Boolean
            x = reader.Item(params.XColumnName)
            y = reader.Item(params.YColumnName)
            z = reader.Item(params.ZColumnName)

            'Check for valid point
            If x Is DBNull.Value Or y Is DBNull.Value Then Return False
            ' Empty text in X or Y also marks the row as having no point.
            If x.ToString = "" Then Return False
            If y.ToString = "" Then Return False

            'Default z value
            If z Is DBNull.Value Then
                z = params.DefaultZValue.ToString()
            ElseIf z.ToString = "" Then
                z = params.DefaultZValue.ToString()
            End If
            Return True
        End Function


        'Add Civil3D points to the drawing
        Public Shared Sub AddCivil3DPoints(ByVal reader As System.Data.Common.DbDataReader, ByVal params As DBPointParameters,
                                           Optional ByVal ptgroup As String = "", Optional ByVal lblstyle As String = "", Optional ByVal map As System.Collections.Specialized.NameValueCollection = Nothing)
            Dim AeccApp As Autodesk.AECC.Interop.UiLand.AeccApplication = Utilities.GetAeccApplication()
            Dim AeccDoc As Autodesk.AECC.Interop.UiLand.AeccDocument = AeccApp.ActiveDocument
            ' One three-element array is refilled for every row and passed to Points.Add.
            Dim xyz(2) As Double


            Try
                Dim xpoint As Object = Nothing
                Dim ypoint As Object = Nothing
                Dim zpoint As Object = Nothing
                ' Collects the numbers of the added points, each followed by a comma, for the
                ' point group query.
                Dim nums As String = ""

                While reader.Read()
                    If Not GetCoordinates(reader, params, xpoint, ypoint, zpoint) Then
                        Continue While
                    End If

                    xyz(0) = CDbl(xpoint)
                    xyz(1) = CDbl(ypoint)
                    xyz(2) = CDbl(zpoint)

                    Dim pt As Aecc.Land.AeccPoint = AeccDoc.Points.Add(xyz)
                    ' A label style is set only when one is given; otherwise the point keeps the
                    ' style it was created with.
                    If lblstyle <> "" Then
                        pt.LabelStyle = lblstyle
                    End If

                    ' After points 12 and 13 have been added, nums is "12,13,".
                    nums = nums & pt.Number.ToString & ","
                End While

                ' The group is updated only after every row is read, so an error in the loop
                ' leaves the new points outside the group. An empty name or "_All Points" skips
                ' this step.
                If Not ptgroup = "" And Not ptgroup = "_All Points" Then
                    Dim pg As Aecc.Land.AeccPointGroup = AeccDoc.PointGroups.Item(ptgroup)
                    If Not pg Is Nothing Then
                        ' An empty IncludeNumbers takes the list as it is; otherwise the list is
                        ' appended after a comma, so "5" becomes "5,12,13,".
                        If pg.QueryBuilder.IncludeNumbers = "" Then
                            pg.QueryBuilder.IncludeNumbers = nums
                        Else
                            pg.QueryBuilder.IncludeNumbers += "," & nums
                        End If
                    End If
                End If

            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End Sub

        'Add blocks to the drawing
        Public Shared Sub AddBlocks(ByVal reader As System.Data.Common.DbDataReader, ByVal params As DBPointParameters, ByVal BlockName As String, Optional ByVal map As System.Collections.Specialized.NameValueCollection = Nothing)
            Dim db As Autodesk.AutoCAD.DatabaseServices.Database = Application.DocumentManager.MdiActiveDocument.Database
            Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = db.TransactionManager
            Using tr As Transaction = tm.StartTransaction()

                Try
                    Dim bt As BlockTable = tm.GetObject(db.BlockTableId, OpenMode.ForRead, False)
                    Dim btr As BlockTableRecord = tm.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite, False)

                    'Find Block in BlockTable
                    Dim Block As BlockReference
                    ' The block definition's id is looked up by name once, before any row is read,
                    ' and is used for every insert.
                    Dim blockId As ObjectId = bt(BlockName)

                    Dim xpoint As Object = Nothing
                    Dim ypoint As Object = Nothing
                    Dim zpoint As Object = Nothing

                    While reader.Read()
                        If Not GetCoordinates(reader, params, xpoint, ypoint, zpoint) Then
                            Continue While
                        End If

                        Dim x As Double
                        ' Strings are parsed with Double.Parse under the current culture; other
                        ' values go through CDbl or implicit conversion.
                        If xpoint.GetType Is GetType(String) Then
                            If xpoint = "" Then
                                Continue While
                            Else
                                x = Double.Parse(xpoint)
                            End If
                        Else
                            x = CDbl(xpoint)
                        End If

                        Dim y As Double
                        If (ypoint.GetType Is GetType(String)) Then
                            If ypoint = "" Then
                                Continue While
                            Else
                                y = Double.Parse(ypoint)
                            End If
                        Else
                            y = ypoint
                        End If

                        Dim z As Double
                        ' A Z filled in from the default arrives here as a string and is parsed
                        ' back to a number.
                        If (zpoint.GetType Is GetType(String)) Then
                            z = Double.Parse(zpoint)
                        Else
                            z = zpoint
                        End If

                        'Insert block
                        Dim loc As Point3d = New Point3d(x, y, z)
                        ' The reference is appended and registered first; its attributes are added
                        ' to its AttributeCollection afterwards.
                        Block = New BlockReference(loc, blockId)
                        btr.AppendEntity(Block)
                        tr.AddNewlyCreatedDBObject(Block, True)

                        'Change attribute values in block
                        Dim blockDef As BlockTableRecord = tr.GetObject(blockId, OpenMode.ForRead)

                        ' Only AttributeDefinition entities in the block definition produce
                        ' attributes, and each one gets a new AttributeReference for this insert.
                        For Each id As ObjectId In blockDef
                            Dim dbobj As Entity = tr.GetObject(id, OpenMode.ForRead)
                            If TypeOf dbobj Is AttributeDefinition Then
                                Dim attdef As AttributeDefinition = dbobj
                                Dim attrib As New AttributeReference
                                attrib.SetAttributeFromBlock(attdef, Matrix3d.Identity)
                                ' The definition's position is used as an offset from the
                                ' insertion point: a block at (100, 200, 0) with a definition at
                                ' (1, -0.5, 0) puts the attribute at (101, 199.5, 0).
                                Dim ins As Point3d = New Point3d(Block.Position.X + attdef.Position.X, Block.Position.Y + attdef.Position.Y, Block.Position.Z + attdef.Position.Z)
                                attrib.Position = ins
                                attrib.Rotation = attdef.Rotation
                                attrib.Tag = attdef.Tag

                                Try
                                    Dim key As String
                                    ' An attribute is appended only once its value is found. A
                                    ' DBNull value raises an ApplicationException, and an unmapped
                                    ' tag or a null map fails the lookup. The inner catch skips that
                                    ' attribute, and the block and the other rows are still added.
                                    key = map.Get(attdef.Tag)
                                    Dim value As Object = reader.Item(key)
                                    If value Is DBNull.Value Then
                                        Throw New System.ApplicationException("tag not found")
                                    End If

                                    ' Height and field length are copied from the definition after
                                    ' the text is set.
                                    attrib.TextString = value.ToString()
                                    attrib.Height = attdef.Height
                                    attrib.FieldLength = attdef.FieldLength
                                    Block.AttributeCollection.AppendAttribute(attrib)
                                    tr.AddNewlyCreatedDBObject(attrib, True)
                                Catch ex As System.Exception
                                End Try
                            End If
                        Next
                    End While
                    ' The commit runs only after every row. An error before it goes to the catch,
                    ' and leaving the Using block disposes the transaction uncommitted.
                    tr.Commit()
                Catch ex As Exception
                    MsgBox(ex.Message)
                Finally
                End Try

            End Using
        End Sub


        Public Shared Sub Test()
            Try
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Finally
            End Try
        End Sub


    End Class
End Class
