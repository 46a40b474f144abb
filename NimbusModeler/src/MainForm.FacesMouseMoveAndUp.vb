' Edits the faces of the selected geometry. A mouse-up builds or changes a face selection, and a
' left-button mouse-move then translates or rotates the vertices of those faces. Both methods
' share form state: SelectedFacesIndex lists the chosen face numbers, EditFaces holds three vertex
' indices per chosen face in the same order, SelectedFaces is the vertex array that edits are
' written into before SetVertices pushes it to the geometry, and SelectedFacesRenderer holds red
' copies of the chosen vertices. Mouse-up must run before a move does anything, since it fills
' these lists and sets SelectedFacesCenter, the pivot used by Rotate.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Imports Microsoft.DirectX.Direct3D

Imports Nimbus


Partial Public Class MainForm
    Inherits Form


    ''' <summary>
    ''' Applies one mouse-move step to the selected faces. The three vectors below start at zero on
    ''' every call, so each call adds only the change from this step's Difx and Dify, not a running
    ''' total. The x and y arguments are not read.
    ''' </summary>
    Private Sub ModifyGeometryFacesOnMouseMove(ByVal Difx As Single, ByVal Dify As Single, ByVal x As Integer, ByVal y As Integer, ByVal e As MouseButtons)

        Dim TranslationVector As New Vector3
        Dim RotationVector As New Vector3
        Dim ResizeVector As New Vector3

        ' Shift-drags are skipped because they draw the selection rectangle that
        ' ModifyFacesOnMouseUp later reads; only a plain left drag edits vertices.
        If e = MouseButtons.Left AndAlso Not ShiftDown AndAlso NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Geometry Then

            ' The camera's up and right axes turn a screen-space drag into a world-space
            ' direction.
            Dim CamX As Vector3
            Dim CamY As Vector3
            CamY = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up
            CamX = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right

            Select Case MouseOperation

                Case NimbusModeler.MouseOperation.Translate

                    Dragging = False

                    If TransformType = CartesianCoordinateAxis.TransformX Then

                        Dim TranslationDelta As Vector3

                        ' Each pixel of drag becomes 0.005 units along the camera's right axis for
                        ' Difx and minus 0.005 along its up axis for Dify; only the X part of that
                        ' camera-plane move is kept. Example: Difx=20, Dify=0, CamX=(0.6,0,0.8)
                        ' gives a delta of (0.012,0,0.016) and a TranslationVector of (0.012,0,0).
                        TranslationDelta = (CamX * (Difx * 0.005F)) + (CamY * (-Dify * 0.005F))
                        TranslationVector.X = TranslationDelta.X

                        Modified = True

                    ElseIf TransformType = CartesianCoordinateAxis.TransformY Then

                        Dim TranslationDelta As Vector3

                        TranslationDelta = (CamX * (Difx * 0.005F)) + (CamY * (-Dify * 0.005F))
                        TranslationVector.Y = TranslationDelta.Y

                        Modified = True

                    ElseIf TransformType = CartesianCoordinateAxis.TransformZ Then

                        Dim TranslationDelta As Vector3

                        TranslationDelta = (CamX * (Difx * 0.005F)) + (CamY * (-Dify * 0.005F))
                        TranslationVector.Z = TranslationDelta.Z

                        Modified = True

                    ElseIf TransformType = CartesianCoordinateAxis.TransformFree Then

                        ' With no axis constraint, the whole camera-plane move is used, so the
                        ' faces slide parallel to the screen.
                        TranslationVector = (CamX * (Difx * 0.005F)) + (CamY * (-Dify * 0.005F))
                        Modified = True

                    End If

                    ' Camera-to-object distance, clamped to at least 0.1 so the division below
                    ' never divides by zero or by a tiny number.
                    Dim Distance As Single = System.Math.Max(Nimbus.MathAide.Distance(NimbusScene.Geometry(NimbusScene.SelectedObject).Position, NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Position), 0.1F)
                    ' Indx gathers every vertex index already moved in this call, so a vertex
                    ' shared by two selected faces moves once and not once per face.
                    Dim Indx As New List(Of Int32)

                    ' Face number F owns the three index-buffer entries F*3, F*3+1 and F*3+2.
                    For I As Int32 = 0 To SelectedFacesIndex.Count - 1

                        Dim NotDuplicated As New List(Of Int32)

                        ' An empty 32-bit list is taken to mean the mesh uses 16-bit indices.
                        ' Mouse-up chooses by Use32BitIndices instead, so both tests must agree.
                        If indices.Count = 0 Then

                            Dim A As Int16 = indices16(SelectedFacesIndex(I) * 3)
                            Dim B As Int16 = indices16((SelectedFacesIndex(I) * 3) + 1)
                            Dim C As Int16 = indices16((SelectedFacesIndex(I) * 3) + 2)

                            If Not Indx.Contains(A) Then
                                NotDuplicated.Add(A)
                                Indx.Add(A)
                            End If
                            If Not Indx.Contains(B) Then
                                NotDuplicated.Add(B)
                                Indx.Add(B)
                            End If
                            If Not Indx.Contains(C) Then
                                NotDuplicated.Add(C)
                                Indx.Add(C)
                            End If
                        Else
                            Dim A As Int32 = indices((SelectedFacesIndex(I) * 3))
                            Dim B As Int32 = indices((SelectedFacesIndex(I) * 3) + 1)
                            Dim C As Int32 = indices((SelectedFacesIndex(I) * 3) + 2)
                            If Not Indx.Contains(A) Then
                                NotDuplicated.Add(A)
                                Indx.Add(A)
                            End If
                            If Not Indx.Contains(B) Then
                                NotDuplicated.Add(B)
                                Indx.Add(B)
                            End If
                            If Not Indx.Contains(C) Then
                                NotDuplicated.Add(C)
                                Indx.Add(C)
                            End If
                        End If
                        ' Only vertices first seen in this face are moved here; vertices already
                        ' in Indx were moved by an earlier face.
                        For J As Int32 = 0 To NotDuplicated.Count - 1
                            Dim Vert As FVFPositionColored = SelectedFaces(NotDuplicated(J))
                            ' Example: a TranslationVector of (0.012,0,0) at distance 3 moves the
                            ' vertex by (0.004,0,0).
                            Vert.Position = Vert.Position + (TranslationVector / Distance)
                            SelectedFaces(NotDuplicated(J)) = Vert

                        Next
                    Next
                    ' The whole edited vertex array goes back to the geometry, and only when at
                    ' least one face is selected.
                    If SelectedFacesIndex.Count > 0 Then
                        NimbusScene.Geometry(NimbusScene.SelectedObject).SetVertices(SelectedFaces)
                        Modified = True
                    End If

                    Dim Color As Int32 = System.Drawing.Color.Red.ToArgb

                    If EditFaces.Count > 0 Then

                        For I As Int32 = 0 To EditFaces.Count - 1

                            SelectedFacesRenderer(I).Position = SelectedFaces(EditFaces(I)).Position
                            SelectedFacesRenderer(I).Color = Color

                        Next
                    End If

                Case NimbusModeler.MouseOperation.Rotate

                    Dim AngleY As Single

                    If TransformType = CartesianCoordinateAxis.TransformX Then

                        ' The angle comes from whichever mouse axis moved more, and a tie goes to
                        ' Difx. Each pixel is one degree. Example: Difx=3, Dify=-7 gives AngleY=7.
                        AngleY = -Dify
                        If System.Math.Max(System.Math.Abs(Difx), System.Math.Abs(Dify)) = System.Math.Abs(Difx) Then
                            AngleY = Difx
                        End If
                        RotationVector.X += MathAide.DegreeToRadian(AngleY)

                        Modified = True

                    ElseIf TransformType = CartesianCoordinateAxis.TransformY Then

                        Dim AngleX As Single

                        AngleX = -Dify
                        If System.Math.Max(System.Math.Abs(Difx), System.Math.Abs(Dify)) = System.Math.Abs(Difx) Then
                            AngleX = Difx
                        End If

                        ' Unlike the X and Z cases, the Y angle is negated before it is applied.
                        RotationVector.Y += MathAide.DegreeToRadian(-AngleX)

                        Modified = True

                    ElseIf TransformType = CartesianCoordinateAxis.TransformZ Then

                        Dim AngleZ As Single

                        AngleZ = -Dify
                        If System.Math.Max(System.Math.Abs(Difx), System.Math.Abs(Dify)) = System.Math.Abs(Difx) Then
                            AngleZ = Difx
                        End If

                        RotationVector.Z += MathAide.DegreeToRadian(AngleZ)

                        Modified = True

                    ElseIf TransformType = CartesianCoordinateAxis.TransformFree Then

                        ' A vertical drag turns about the camera's right axis and a horizontal
                        ' drag about its up axis; the summed vector is then read as yaw (Y), pitch
                        ' (X) and roll (Z) angles.
                        RotationVector += CamX * MathAide.DegreeToRadian(-Dify)
                        RotationVector += CamY * MathAide.DegreeToRadian(-Difx)

                        Modified = True

                    End If

                    ' RotationYawPitchRoll takes yaw, pitch, roll, so the Y, X and Z components
                    ' are passed in that order.
                    Dim RotatMatrix As Matrix = Matrix.RotationYawPitchRoll(RotationVector.Y, RotationVector.X, RotationVector.Z)

                    ' The pivot is the bounding-sphere center set on the last mouse-up; it does
                    ' not change during a drag.
                    Dim RotationCenter As Vector3 = SelectedFacesCenter

                    Dim Translation As Matrix = Matrix.Translation(RotationCenter)
                    Dim TranslationReverse As Matrix = Matrix.Translation(-RotationCenter)
                    Dim Indx As New List(Of Int32)

                    For I As Int32 = 0 To SelectedFacesIndex.Count - 1

                        Dim NotDuplicated As New List(Of Int32)

                        If indices.Count = 0 Then

                            Dim A As Int16 = indices16(SelectedFacesIndex(I) * 3)
                            Dim B As Int16 = indices16((SelectedFacesIndex(I) * 3) + 1)
                            Dim C As Int16 = indices16((SelectedFacesIndex(I) * 3) + 2)

                            If Not Indx.Contains(A) Then
                                NotDuplicated.Add(A)
                                Indx.Add(A)
                            End If
                            If Not Indx.Contains(B) Then
                                NotDuplicated.Add(B)
                                Indx.Add(B)
                            End If
                            If Not Indx.Contains(C) Then
                                NotDuplicated.Add(C)
                                Indx.Add(C)
                            End If
                        Else
                            Dim A As Int32 = indices((SelectedFacesIndex(I) * 3))
                            Dim B As Int32 = indices((SelectedFacesIndex(I) * 3) + 1)
                            Dim C As Int32 = indices((SelectedFacesIndex(I) * 3) + 2)

                            If Not Indx.Contains(A) Then
                                NotDuplicated.Add(A)
                                Indx.Add(A)
                            End If
                            If Not Indx.Contains(B) Then
                                NotDuplicated.Add(B)
                                Indx.Add(B)
                            End If
                            If Not Indx.Contains(C) Then
                                NotDuplicated.Add(C)
                                Indx.Add(C)
                            End If
                        End If
                        For J As Int32 = 0 To NotDuplicated.Count - 1
                            Dim Vert As FVFPositionColored = SelectedFaces(NotDuplicated(J))

                            ' The vertex moves so the pivot sits at the origin, is rotated, then
                            ' moves back. Changing this order would rotate about the model origin
                            ' instead of the selection's center.
                            Vert.Position = Vector3.TransformCoordinate(Vert.Position, TranslationReverse)
                            Vert.Position = Vector3.TransformCoordinate(Vert.Position, RotatMatrix)
                            Vert.Position = Vector3.TransformCoordinate(Vert.Position, Translation)
                            SelectedFaces(NotDuplicated(J)) = Vert

                        Next
                    Next
                    If SelectedFacesIndex.Count > 0 Then
                        NimbusScene.Geometry(NimbusScene.SelectedObject).SetVertices(SelectedFaces)
                        Modified = True
                    End If
                    ' The red highlight copies are refreshed from the rotated vertices, as in
                    ' Translate.
                    Dim Color As Int32 = System.Drawing.Color.Red.ToArgb
                    If EditFaces.Count > 0 Then

                        For I As Int32 = 0 To EditFaces.Count - 1

                            SelectedFacesRenderer(I).Position = SelectedFaces(EditFaces(I)).Position
                            SelectedFacesRenderer(I).Color = Color
                        Next
                    End If

                ' Turns the selected vertices about the origin of their own coordinate space
                ' rather than about SelectedFacesCenter; ResizeVector holds the rotation angles in
                ' this case.
                Case MouseOperation.RotateAround
                    Dim Vert As New List(Of CustomVertex.PositionColored)
                    For I As Int32 = 0 To SelectedFacesIndex.Count - 1

                        Dim A As Int32
                        Dim B As Int32
                        Dim C As Int32

                        If indices.Count = 0 Then

                            ' 16-bit indices are widened to Int32 here, so both branches index
                            ' SelectedFaces the same way.
                            A = indices16(SelectedFacesIndex(I) * 3)
                            B = indices16((SelectedFacesIndex(I) * 3) + 1)
                            C = indices16((SelectedFacesIndex(I) * 3) + 2)
                        Else
                            A = indices((SelectedFacesIndex(I) * 3))
                            B = indices((SelectedFacesIndex(I) * 3) + 1)
                            C = indices((SelectedFacesIndex(I) * 3) + 2)
                        End If
                        Vert.Add(SelectedFaces(A))
                        Vert.Add(SelectedFaces(B))
                        Vert.Add(SelectedFaces(C))


                    Next

                    ' The angle uses the same dominant-axis rule as Rotate, but here the Y angle
                    ' is not negated.
                    If TransformType = CartesianCoordinateAxis.TransformX Then

                        Dim AngleY As Single

                        AngleY = -Dify
                        If System.Math.Max(System.Math.Abs(Difx), System.Math.Abs(Dify)) = System.Math.Abs(Difx) Then
                            AngleY = Difx
                        End If
                        ResizeVector.X += MathAide.DegreeToRadian(AngleY)

                        Modified = True

                    ElseIf TransformType = CartesianCoordinateAxis.TransformY Then

                        Dim AngleX As Single

                        AngleX = -Dify
                        If System.Math.Max(System.Math.Abs(Difx), System.Math.Abs(Dify)) = System.Math.Abs(Difx) Then
                            AngleX = Difx
                        End If

                        ResizeVector.Y += MathAide.DegreeToRadian(AngleX)

                        Modified = True

                    ElseIf TransformType = CartesianCoordinateAxis.TransformZ Then

                        Dim AngleZ As Single

                        AngleZ = -Dify
                        If System.Math.Max(System.Math.Abs(Difx), System.Math.Abs(Dify)) = System.Math.Abs(Difx) Then
                            AngleZ = Difx
                        End If

                        ResizeVector.Z += MathAide.DegreeToRadian(AngleZ)

                        Modified = True

                    ElseIf TransformType = CartesianCoordinateAxis.TransformFree Then

                        ResizeVector += CamX * MathAide.DegreeToRadian(-Dify)
                        ResizeVector += CamY * MathAide.DegreeToRadian(-Difx)

                        Modified = True

                    End If


                    ' There is no pivot translation, so the rotation is about the origin. Example:
                    ' an X angle of 90 degrees takes a vertex at (0,1,0) to about (0,0,1) or
                    ' (0,0,-1), depending on the sign of the angle.
                    Dim RotatMatrix As Matrix = Matrix.RotationYawPitchRoll(ResizeVector.Y, ResizeVector.X, ResizeVector.Z)

                    Dim Indx As New List(Of Int32)

                    For I As Int32 = 0 To SelectedFacesIndex.Count - 1

                        Dim NotDuplicated As New List(Of Int32)

                        If indices.Count = 0 Then

                            Dim A As Int16 = indices16(SelectedFacesIndex(I) * 3)
                            Dim B As Int16 = indices16((SelectedFacesIndex(I) * 3) + 1)
                            Dim C As Int16 = indices16((SelectedFacesIndex(I) * 3) + 2)

                            If Not Indx.Contains(A) Then
                                NotDuplicated.Add(A)
                                Indx.Add(A)
                            End If
                            If Not Indx.Contains(B) Then
                                NotDuplicated.Add(B)
                                Indx.Add(B)
                            End If
                            If Not Indx.Contains(C) Then
                                NotDuplicated.Add(C)
                                Indx.Add(C)
                            End If
                        Else
                            Dim A As Int32 = indices((SelectedFacesIndex(I) * 3))
                            Dim B As Int32 = indices((SelectedFacesIndex(I) * 3) + 1)
                            Dim C As Int32 = indices((SelectedFacesIndex(I) * 3) + 2)

                            If Not Indx.Contains(A) Then
                                NotDuplicated.Add(A)
                                Indx.Add(A)
                            End If
                            If Not Indx.Contains(B) Then
                                NotDuplicated.Add(B)
                                Indx.Add(B)
                            End If
                            If Not Indx.Contains(C) Then
                                NotDuplicated.Add(C)
                                Indx.Add(C)
                            End If
                        End If
                        ' Shared vertices are rotated once, filtered through Indx as in the other
                        ' cases.
                        For J As Int32 = 0 To NotDuplicated.Count - 1
                            Dim NewVert As FVFPositionColored = SelectedFaces(NotDuplicated(J))

                            NewVert.Position = Vector3.TransformCoordinate(NewVert.Position, RotatMatrix)

                            SelectedFaces(NotDuplicated(J)) = NewVert

                        Next
                    Next
                    If SelectedFacesIndex.Count > 0 Then
                        NimbusScene.Geometry(NimbusScene.SelectedObject).SetVertices(SelectedFaces)
                        Modified = True
                    End If

                    ' The highlight copies are refreshed so they follow the rotated vertices.
                    Dim Color2 As Int32 = System.Drawing.Color.Red.ToArgb
                    If EditFaces.Count > 0 Then

                        For I As Int32 = 0 To EditFaces.Count - 1

                            SelectedFacesRenderer(I).Position = SelectedFaces(EditFaces(I)).Position
                            SelectedFacesRenderer(I).Color = Color2
                        Next

                    End If
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Ends a face-selection gesture when the left button is released over selected geometry. Shift
    ''' adds every face whose projected center lies in the drag rectangle, right Ctrl toggles the
    ''' face under the cursor, and a plain click replaces the selection with that face. After any
    ''' mouse-up, the selection's center is recomputed for Rotate.
    ''' </summary>
    Private Sub ModifyFacesOnMouseUp(ByVal x As Int32, ByVal y As Int32, ByVal e As MouseButtons)

        If e = MouseButtons.Left AndAlso NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Geometry Then

            'check if shift is down
            If ShiftDown Then 'multiface selection

                Dim Center As Vector3() = NimbusScene.Geometry(NimbusScene.SelectedObject).GetCenterOfFaces

                Dim Is32BitIndex As Boolean = NimbusScene.Geometry(NimbusScene.SelectedObject).Use32BitIndices

                ' With back-face selection off, faces turned away from the camera are left out of
                ' the rectangle selection.
                If My.Settings.EnableBackFacesVerticesSelection = False Then
                    Dim Normals As Vector3() = NimbusScene.Geometry(NimbusScene.SelectedObject).GetFacesNormals(False)
                    For I As Int32 = 0 To Center.Length - 1
                        Dim V As Vector3 = Center(I)
                        ' The face center is projected to screen pixels so it can be compared with
                        ' the drag rectangle; CInt rounds it to whole pixels.
                        V = Vector3.Project(V, UIRender.Core, NimbusScene.Geometry(NimbusScene.SelectedObject).World)
                        Dim CameraViewVector As Vector3 = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Forward
                        Dim Face As Vector3 = Vector3.Normalize(Normals(I))
                        ' A negative dot product means the face normal points against the view
                        ' direction, toward the camera. Example: Forward=(0,0,1), normal (0,0,-1)
                        ' gives -1 and can be selected; normal (0,0,1) gives +1 and is skipped.
                        Dim dot As Single = Vector3.Dot(Face, CameraViewVector)
                        '=> If the face center is inside the rectangle, the face points toward the camera and is not selected yet
                        If RectangleAssistant.DragginRectangle.Contains(CInt(V.X), CInt(V.Y)) AndAlso dot < 0 AndAlso SelectedFacesIndex.Contains(I) = False Then 'if face is in selected rectangle and have not selected
                            Dim A As Int32
                            Dim B As Int32
                            Dim C As Int32
                            '=> Add Indexes to EditFaces List
                            If Is32BitIndex Then

                                A = indices(I * 3)
                                B = indices((I * 3) + 1)
                                C = indices((I * 3) + 2)
                                'A and B and C must be added in a row
                                EditFaces.Add(A)
                                EditFaces.Add(B)
                                EditFaces.Add(C)

                            Else

                                A = indices16(I * 3)
                                B = indices16((I * 3) + 1)
                                C = indices16((I * 3) + 2)
                                'A and B and C must be added in a row
                                EditFaces.Add(A)
                                EditFaces.Add(B)
                                EditFaces.Add(C)

                            End If
                            ' The face number is added right after its three EditFaces entries, so
                            ' face k in SelectedFacesIndex always owns EditFaces entries 3k to
                            ' 3k+2.
                            SelectedFacesIndex.Add(I)
                        End If
                    Next
                Else
                    ' With back-face selection on, every face whose center is in the rectangle
                    ' counts, whichever way it faces.
                    For I As Int32 = 0 To Center.Length - 1
                        Dim V As Vector3 = Center(I)
                        V = Vector3.Project(V, UIRender.Core, NimbusScene.Geometry(NimbusScene.SelectedObject).World)
                        If RectangleAssistant.DragginRectangle.Contains(CInt(V.X), CInt(V.Y)) AndAlso SelectedFacesIndex.Contains(I) = False Then 'if face is in selected rectangle and have not selected

                            Dim A As Int32
                            Dim B As Int32
                            Dim C As Int32

                            If Is32BitIndex Then

                                A = indices((I * 3))
                                B = indices((I * 3) + 1)
                                C = indices((I * 3) + 2)
                                'A and B and C must be added in a row
                                EditFaces.Add(A)
                                EditFaces.Add(B)
                                EditFaces.Add(C)
                            Else

                                A = indices16((I * 3))
                                B = indices16((I * 3) + 1)
                                C = indices16((I * 3) + 2)
                                'A and B and C must be added in a row
                                EditFaces.Add(A)
                                EditFaces.Add(B)
                                EditFaces.Add(C)

                            End If

                            SelectedFacesIndex.Add(I)
                        End If
                    Next
                End If

                ' The rectangle adds to the existing selection. If nothing is selected afterward,
                ' all selection state is cleared and the menu item is disabled.
                If EditFaces.Count > 0 Then

                    AddVertexToolStripMenuItem.Enabled = True
                    SelectedFacesRenderer = Nothing
                    ' The upper bound is EditFaces.Count-1, so there is one highlight entry per
                    ' EditFaces entry, the size the move handler relies on.
                    SelectedFacesRenderer = New CustomVertex.PositionColored(EditFaces.Count - 1) {}
                    Dim Color As Int32 = System.Drawing.Color.Red.ToArgb
                    For I As Int32 = 0 To EditFaces.Count - 1
                        SelectedFacesRenderer(I).Position = SelectedFaces(EditFaces(I)).Position
                        SelectedFacesRenderer(I).Color = Color
                    Next
                Else
                    AddVertexToolStripMenuItem.Enabled = False
                    SelectedFacesIndex.Clear()
                    SelectedFacesRenderer = Nothing
                    EditFaces.Clear()
                End If

            ElseIf RCtrlDown Then

                Dim Is32BitIndex As Boolean = NimbusScene.Geometry(NimbusScene.SelectedObject).Use32BitIndices
                Dim A As Int32
                ' MouseIntersectsTriangle reports, through A, the face number under the cursor
                ' when it returns True.
                If NimbusScene.Geometry(NimbusScene.SelectedObject).MouseIntersectsTriangle(New Vector3(x, y, 0), A) Then

                    AddVertexToolStripMenuItem.Enabled = True

                    ' A face not yet selected is added. Clicking a selected face removes it.
                    If Not SelectedFacesIndex.Contains(A) Then

                        If Is32BitIndex Then
                            EditFaces.Add(indices(A * 3))
                            EditFaces.Add(indices((A * 3) + 1))
                            EditFaces.Add(indices((A * 3) + 2))
                        Else
                            EditFaces.Add(CInt(indices16((A * 3))))
                            EditFaces.Add(CInt(indices16((A * 3) + 1)))
                            EditFaces.Add(CInt(indices16((A * 3) + 2)))
                        End If

                        SelectedFacesIndex.Add(A)
                    Else

                        ' The face's position in SelectedFacesIndex locates its triple in
                        ' EditFaces. Example: SelectedFacesIndex=[4,9] and
                        ' EditFaces=[a,b,c,d,e,f]; toggling face 9 gives I=1, and three removals
                        ' at 3 leave [a,b,c].
                        Dim I As Int32 = SelectedFacesIndex.IndexOf(A)

                        SelectedFacesIndex.RemoveAt(I)
                        EditFaces.RemoveAt(I * 3)
                        EditFaces.RemoveAt(I * 3)
                        EditFaces.RemoveAt(I * 3)

                    End If

                    ' The highlight array is rebuilt so it stays the same length as EditFaces
                    ' after the add or remove.
                    If EditFaces.Count > 0 Then

                        AddVertexToolStripMenuItem.Enabled = True
                        SelectedFacesRenderer = Nothing
                        SelectedFacesRenderer = New CustomVertex.PositionColored(EditFaces.Count - 1) {}
                        Dim Color As Int32 = System.Drawing.Color.Red.ToArgb
                        For I As Int32 = 0 To EditFaces.Count - 1
                            SelectedFacesRenderer(I).Position = SelectedFaces(EditFaces(I)).Position
                            SelectedFacesRenderer(I).Color = Color
                        Next
                    Else
                        AddVertexToolStripMenuItem.Enabled = False
                        SelectedFacesIndex.Clear()
                        SelectedFacesRenderer = Nothing
                        EditFaces.Clear()
                    End If
                Else
                    ' On a miss the menu item is disabled, but the current selection is kept.
                    AddVertexToolStripMenuItem.Enabled = False

                End If
            Else

                Dim Is32BitIndex As Boolean = NimbusScene.Geometry(NimbusScene.SelectedObject).Use32BitIndices

                'a single click replaces the selection with the face under the mouse
                SelectedFacesIndex.Clear()
                EditFaces.Clear()
                SelectedFacesRenderer = Nothing
                Dim A As Int32
                If NimbusScene.Geometry(NimbusScene.SelectedObject).MouseIntersectsTriangle(New Vector3(x, y, 0), A) Then

                    AddVertexToolStripMenuItem.Enabled = True
                    ' Upper bound 2 makes a three-entry array, one per corner of the clicked face.
                    SelectedFacesRenderer = New CustomVertex.PositionColored(2) {}
                    Dim Color As Int32 = System.Drawing.Color.Red.ToArgb
                    If Is32BitIndex Then
                        EditFaces.Add(indices(A * 3))
                        EditFaces.Add(indices((A * 3) + 1))
                        EditFaces.Add(indices((A * 3) + 2))
                        SelectedFacesRenderer(0).Position = SelectedFaces(indices(A * 3)).Position
                        SelectedFacesRenderer(0).Color = Color
                        SelectedFacesRenderer(1).Position = SelectedFaces(indices((A * 3) + 1)).Position
                        SelectedFacesRenderer(1).Color = Color
                        SelectedFacesRenderer(2).Position = SelectedFaces(indices((A * 3) + 2)).Position
                        SelectedFacesRenderer(2).Color = Color

                    Else

                        EditFaces.Add(CInt(indices16((A * 3))))
                        EditFaces.Add(CInt(indices16((A * 3) + 1)))
                        EditFaces.Add(CInt(indices16((A * 3) + 2)))
                        SelectedFacesRenderer(0).Position = SelectedFaces(CInt(indices16(A * 3))).Position
                        SelectedFacesRenderer(0).Color = Color
                        SelectedFacesRenderer(1).Position = SelectedFaces(CInt(indices16((A * 3) + 1))).Position
                        SelectedFacesRenderer(1).Color = Color
                        SelectedFacesRenderer(2).Position = SelectedFaces(CInt(indices16((A * 3) + 2))).Position
                        SelectedFacesRenderer(2).Color = Color


                    End If
                    ' After a hit, the selection holds exactly one face and three EditFaces
                    ' entries.
                    SelectedFacesIndex.Add(A)
                Else
                    AddVertexToolStripMenuItem.Enabled = False
                End If

            End If

            ' The status label shows how many faces are selected, or 0 when there is no list.
            If Not SelectedFacesIndex Is Nothing Then

                EditModeLabel.Text = "Edit Mode: Editing Faces."
                EditModeLabel.Text &= " Selected Faces: " & SelectedFacesIndex.Count.ToString

            Else

                EditModeLabel.Text = "Edit Mode: Editing Faces."
                EditModeLabel.Text &= " Selected Faces: 0"

            End If

        End If

        ' Runs on every mouse-up, whatever the button. ComputeBoundingSphere writes the sphere
        ' center into SelectedFacesCenter, the pivot Rotate uses, and its returned radius is
        ' ignored. With fewer than three highlighted vertices, the previous center is kept.
        If SelectedFacesRenderer IsNot Nothing Then
            If SelectedFacesRenderer.Length >= 3 Then
                Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingSphere(SelectedFacesRenderer, VertexFormats.Position Or VertexFormats.Diffuse, SelectedFacesCenter)
            End If
        End If

    End Sub

End Class
