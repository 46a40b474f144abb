Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Partial Public Class Effect
    Implements IResource

    ''' <summary>
    ''' Walks Parameters1 in order and sends each parameter the scene value its semantic names.
    ''' PassID is read only by the render-target texture case.
    ''' </summary>
    Private Sub ApplySemantics(ByVal PassID As Integer)
        Dim PointLightIndex As Integer
        Dim SpotLightIndex As Integer
        Dim DirctionalLightIndex As Integer
        Dim ViewDirectionalLightIndex As Integer
        Dim ViewPointLightIndex As Integer
        Dim ViewSpotLightIndex As Integer
        Dim ProjectionDirectionalLightIndex As Integer
        Dim ProjectionPointLightIndex As Integer
        Dim ProjectionSpotLightIndex As Integer
        ' The loop index i must match the parameter's position, because the render-target check
        ' compares i directly.
        For i As Integer = 0 To Parameters1.Count - 1

            With Parameters1.Item(i)
                ' Only parameters used by the active technique are sent. ActiveTechnique1 must
                ' hold the same kind of value that each parameter's Tecniques list stores.
                If Not .Tecniques.Contains(ActiveTechnique1) Then
                    Continue For
                End If
                ' Automatic parameters send their own stored value and never reach the semantic
                ' switch below. A failing commit is swallowed so the remaining parameters are
                ' still sent.
                If (.Automatic = True) Then
                    Try
                        ' A parameter with no value, or of type Void, has nothing to commit.
                        If (Not .ParameterValue Is Nothing AndAlso Not .ParameterType = EffectParameterType.Void) Then
                            .CommitValue()
                        End If
                    Catch ex As Exception
                    End Try
                    Continue For
                End If
                Select Case .SemanticType

                    Case ParameterSemanticType.Object
                        If .BoundObject = ParameterObjectType.Camera Then
                            ' A camera parameter with a negative BoundObjectID refers to the
                            ' current view. Only SemanticID 11, the camera position, is sent in
                            ' that case.
                            If .BoundObjectID < 0 Then
                                If .SemanticID = 11 Then
                                    ' The view matrix maps world space to camera space, so its
                                    ' inverse maps camera space back to world space. The
                                    ' translation of the inverse is therefore the eye point in
                                    ' world coordinates.
                                    SetParameterFromHandle(.Handle, Matrix.Invert(CoreReference.View).Position)
                                End If
                                Continue For
                            End If

                        ElseIf .BoundObject = ParameterObjectType.DLight Then
                            DirctionalLightIndex = 0
                            DirctionalLightIndex = 0
                            ' SemanticLookUpIndex picks the n-th light of one type, counting only
                            ' lights of that type in CoreReference order. With lights [Point,
                            ' Directional, Point], a PLight index of 1 selects y = 2.
                            For y As Integer = 0 To CoreReference.NumberOfLights - 1

                                ' An empty slot is skipped before the type test, so it does not
                                ' advance the counter. With slots [Nothing, Directional] and
                                ' SemanticLookUpIndex 0, the light at y = 1 is chosen.
                                If CoreReference(y) Is Nothing Then Continue For
                                ' The Try covers one light at a time. If reading or sending
                                ' throws, the increment at the end of this block is skipped for
                                ' that light, so the next directional light is compared against
                                ' the same index value.
                                Try
                                    If CoreReference(y).LightType = LightType.Directional Then
                                        ' A SemanticLookUpIndex that is negative, or not less than
                                        ' the number of directional lights, never matches, and
                                        ' nothing is sent for the parameter.
                                        If DirctionalLightIndex = .SemanticLookUpIndex Then
                                            If .SemanticID = 12 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).DirectionVar)
                                            ElseIf .SemanticID = 0 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).Ambient)
                                            ElseIf .SemanticID = 1 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).Diffuse)
                                            ElseIf .SemanticID = 2 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).Specular)
                                            ElseIf .SemanticID = 6 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).RangeVar)
                                            ElseIf .SemanticID = 7 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).Attenuation0var)
                                            ElseIf .SemanticID = 8 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).Attenuation1var)
                                            ElseIf .SemanticID = 9 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).Attenuation2var)
                                            ElseIf .SemanticID = 10 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).FalloffVar)
                                            End If
                                        End If
                                        ' The count advances after the comparison, so the first
                                        ' directional light is compared as index 0. With
                                        ' SemanticLookUpIndex 1 and lights [D, D], y = 0 fails at
                                        ' 0, the count becomes 1, and y = 1 matches.
                                        DirctionalLightIndex += 1
                                    End If
                                Catch ex As Exception

                                End Try
                            Next
                            ' The directional scan has no Exit For and visits every remaining
                            ' light after a match. Once the match has been counted, the counter is
                            ' past the lookup index, so no later light matches again.
                            Continue For
                        ' Material values all come from CoreReference.Material. SemanticIDs other
                        ' than 0 to 3, 13 and 14 match no branch and send nothing.
                        ElseIf .BoundObject = ParameterObjectType.Material Then
                            If .SemanticID = 0 Then 'Ambient
                                Try
                                    SetParameterFromHandle(.Handle, CoreReference.Material.AmbientColor)
                                Catch ex As Exception
                                End Try
                                Continue For
                            ElseIf .SemanticID = 1 Then 'Diffuse
                                ' A diffuse semantic on a texture-typed parameter receives a
                                ' texture. On any other type it receives the material's diffuse
                                ' color.
                                If (.ParameterType = EffectParameterType.Texture) Or (.ParameterType = EffectParameterType.Texture) Or (.ParameterType = EffectParameterType.D3DTEXTURE) Then
                                    ' A BoundObjectID of zero or below uses texture slot 0. A
                                    ' higher ID selects that slot directly.
                                    If .BoundObjectID = 0 Or .BoundObjectID < 0 Then
                                        ' Both reads of slot 0 sit inside this Try, so an
                                        ' exception from Texture(0) also leaves the parameter with
                                        ' its previous value.
                                        Try
                                            ' An empty slot sends nothing, so the effect keeps
                                            ' whatever texture it held before.
                                            If (CoreReference.Texture(0)) IsNot Nothing Then
                                                SetParameterFromHandle(.Handle, CoreReference.Texture(0))
                                            End If
                                        Catch ex As Exception
                                        End Try
                                    Else
                                        Try
                                            ' Any exception from looking up this slot is
                                            ' swallowed, and the parameter keeps its previous
                                            ' texture.
                                            If (CoreReference.Texture(.BoundObjectID)) IsNot Nothing Then
                                                SetParameterFromHandle(.Handle, CoreReference.Texture(.BoundObjectID))
                                            End If
                                        Catch ex As Exception
                                        End Try
                                    End If
                                Else
                                    ' Unlike the other material sends, this one has no Try. An
                                    ' exception here leaves ApplySemantics, and no later parameter
                                    ' is sent in this call.
                                    SetParameterFromHandle(.Handle, CoreReference.Material.DiffuseColor)
                                End If

                                ' Each material branch ends with Continue For, so a handled
                                ' material parameter never reaches the code after the If chain.
                                Continue For
                            ElseIf .SemanticID = 2 Then 'Specular
                                Try
                                    SetParameterFromHandle(.Handle, CoreReference.Material.SpecularColor)
                                Catch ex As Exception
                                End Try
                                Continue For
                            ElseIf .SemanticID = 3 Then 'Emissive
                                Try
                                    SetParameterFromHandle(.Handle, CoreReference.Material.EmissiveColor)
                                Catch ex As Exception
                                End Try
                                Continue For
                            ' Both power and sharpness receive the same material value.
                            ElseIf .SemanticID = 13 Or .SemanticID = 14 Then '13 = power 14 = sharpness
                                Try
                                    ' SpecularSharpness is the only source for both IDs, so a
                                    ' shader that declares both receives equal values.
                                    SetParameterFromHandle(.Handle, CoreReference.Material.SpecularSharpness)
                                Catch ex As Exception
                                End Try
                                Continue For
                            End If
                        ' Point lights are matched the same way as directional ones, with position
                        ' (11) in place of direction (12). Direction and the cone angles 4 and 5
                        ' send nothing here.
                        ElseIf .BoundObject = ParameterObjectType.PLight Then
                            PointLightIndex = 0
                            For y As Integer = 0 To CoreReference.NumberOfLights - 1


                                If CoreReference(y) Is Nothing Then Continue For
                                Try
                                    If CoreReference(y).LightType = LightType.Point Then
                                        ' After a match the branch leaves the light loop whatever
                                        ' SemanticID held, so an unhandled SemanticID ends the
                                        ' scan with nothing sent.
                                        If PointLightIndex = .SemanticLookUpIndex Then
                                            If .SemanticID = 11 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).PositionVar)
                                            ElseIf .SemanticID = 0 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).Ambient)
                                            ElseIf .SemanticID = 1 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).Diffuse)
                                            ElseIf .SemanticID = 2 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).Specular)
                                            ElseIf .SemanticID = 6 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).RangeVar)
                                            ElseIf .SemanticID = 7 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).Attenuation0var)
                                            ElseIf .SemanticID = 8 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).Attenuation1var)
                                            ElseIf .SemanticID = 9 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).Attenuation2var)
                                            ElseIf .SemanticID = 10 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).FalloffVar)
                                            End If
                                            ' Stop scanning once the requested point light has
                                            ' been sent.
                                            Exit For
                                        End If
                                        ' This is reached only for a point light that did not
                                        ' match, because a match leaves the loop first. With
                                        ' lights [P, S, P] and lookup 1, y = 0 raises the count to
                                        ' 1, y = 1 is not a point light, and y = 2 matches.
                                        PointLightIndex += 1
                                    End If
                                Catch ex As Exception
                                End Try
                            Next
                            ' This Continue For is outside the light loop, so it moves the outer
                            ' loop to the next parameter. The Continue For on an empty slot above
                            ' only advances y.
                            Continue For
                        ' Spot lights accept every light SemanticID this method handles: position,
                        ' direction, the three colors, both cone angles, range, the three
                        ' attenuation terms and falloff.
                        ElseIf .BoundObject = ParameterObjectType.SLight Then
                            SpotLightIndex = 0
                            ' This is the same count-by-type scan, and it stops at the first match
                            ' as the point scan does.
                            For y As Integer = 0 To CoreReference.NumberOfLights - 1

                                If CoreReference(y) Is Nothing Then Continue For
                                Try
                                    If CoreReference(y).LightType = LightType.Spot Then
                                        If SpotLightIndex = .SemanticLookUpIndex Then
                                            If .SemanticID = 11 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).PositionVar)
                                            ElseIf .SemanticID = 12 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).DirectionVar)
                                            ElseIf .SemanticID = 0 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).Ambient)
                                            ElseIf .SemanticID = 1 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).Diffuse)
                                            ElseIf .SemanticID = 2 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).Specular)
                                            ElseIf .SemanticID = 4 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).InnerConeAngleVar)
                                            ElseIf .SemanticID = 5 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).OuterConeAngleVar)
                                            ElseIf .SemanticID = 6 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).RangeVar)
                                            ElseIf .SemanticID = 7 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).Attenuation0var)
                                            ElseIf .SemanticID = 8 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).Attenuation1var)
                                            ElseIf .SemanticID = 9 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).Attenuation2var)
                                            ElseIf .SemanticID = 10 Then
                                                SetParameterFromHandle(.Handle, CoreReference(y).FalloffVar)
                                            End If
                                            ' Stop scanning once the requested spot light has been
                                            ' sent.
                                            Exit For
                                        End If
                                        SpotLightIndex += 1
                                    End If
                                Catch ex As Exception
                                End Try
                            Next
                            Continue For
                        ' The scene ambient color is sent without an index or lookup, whatever
                        ' BoundObjectID holds.
                        ElseIf .BoundObject = ParameterObjectType.Ambient Then
                            ' No Try surrounds this send, so an exception here leaves
                            ' ApplySemantics before later parameters are sent. Falling out of the
                            ' If chain ends the Object case, so no Continue For is needed.
                            SetParameterFromHandle(.Handle, CoreReference.AmbientColor)
                        End If
                    ' None of the time sends is wrapped in a Try. A SemanticID above 3 matches no
                    ' branch and sends nothing.
                    Case ParameterSemanticType.Time
                        ' SemanticID 0 and 1 both receive the elapsed time. The value is narrowed
                        ' to Single because shader floats are single precision.
                        If .SemanticID < 2 Then 'Time or Elapsed
                            ' The test is SemanticID < 2, so a negative SemanticID also receives
                            ' the elapsed time.
                            SetParameterFromHandle(.Handle, CSng(CoreReference.ElapsedTime))

                        ElseIf .SemanticID = 2 Then 'Absolute Time
                            ' Single holds about seven significant digits, so the fractional part
                            ' carried by the absolute time shrinks as the value grows.
                            SetParameterFromHandle(.Handle, CSng(CoreReference.AbsoluteTime))
                        ElseIf .SemanticID = 3 Then 'Hour of day
                            ' TimeOfDay is the current local time, so Hour is an Integer from 0 to
                            ' 23.
                            SetParameterFromHandle(.Handle, TimeOfDay.Hour)
                        End If


                    ' The whole transformation switch shares one Try. An exception from any
                    ' product, lookup or send is swallowed, and the parameter keeps its previous
                    ' value. The per-light scans also have their own inner Try blocks.
                    Case ParameterSemanticType.Transformation
                        Try
                            ' SemanticIDs 0 to 22 are handled, and any other value matches no case
                            ' and sends nothing. Each case passes the raw matrix or product and
                            ' leaves inversion or transposition to the MatrixMethods flag.
                            Select Case .SemanticID
                                Case 0 'World
                                    ' The MatrixMethods argument names the transform applied
                                    ' before sending: None, Invert, Transpose or InvertTranspose.
                                    SetParameterFromHandle(.Handle, CoreReference.World, MatrixMethods.None)
                                    ' Visual Basic cases never fall through, so this Exit Select
                                    ' ends only the inner SemanticID switch. Control then reaches
                                    ' the outer End Select and the next parameter.
                                    Exit Select
                                Case 1 'View
                                    ' All three view counters are reset here, though each scan
                                    ' below reads only its own.
                                    ViewDirectionalLightIndex = 0
                                    ViewPointLightIndex = 0
                                    ViewSpotLightIndex = 0
                                    ' With no bound object, the camera view matrix is sent.
                                    ' Camera, Material and Ambient bindings match none of the
                                    ' branches below and reach the end of this case with nothing
                                    ' sent.
                                    If .BoundObject = ParameterObjectType.None Then
                                        SetParameterFromHandle(.Handle, CoreReference.View, MatrixMethods.None)
                                        Exit Select
                                    End If
                                    ' A light-bound view parameter receives that light's LightView
                                    ' matrix instead of the camera view. The light is picked by
                                    ' the same count-by-type rule as the Object case.
                                    If .BoundObject = ParameterObjectType.DLight Then
                                        Try
                                            For y As Integer = 0 To CoreReference.NumberOfLights - 1
                                                ' Empty slots neither match nor count.
                                                If CoreReference(y) Is Nothing Then Continue For
                                                Try
                                                    If CoreReference(y).LightType = LightType.Directional Then
                                                        If ViewDirectionalLightIndex = .SemanticLookUpIndex Then
                                                            SetParameterFromHandle(.Handle, CoreReference(y).LightView, MatrixMethods.None)
                                                            ' Exit Select leaves the SemanticID switch once the
                                                            ' matching light's view matrix is sent, so later
                                                            ' lights are not checked.
                                                            Exit Select
                                                        End If
                                                        ' The counter moves only past directional lights
                                                        ' that did not match, because a match leaves the
                                                        ' switch before this line.
                                                        ViewDirectionalLightIndex += 1
                                                    End If
                                                Catch ex As Exception
                                                End Try
                                            Next
                                            ' Reached only when no light of this type has the
                                            ' requested index. Nothing is sent, and the shader
                                            ' keeps its previous matrix.
                                            Exit Select
                                        Catch ex As Exception
                                            ' An exception outside the per-light Try, such as one
                                            ' from the empty-slot check, also ends this case with
                                            ' nothing sent.
                                            Exit Select
                                        End Try
                                    End If
                                    ' Point lights follow the same pattern. The branch leaves
                                    ' through Exit Select on a match, or after the loop when none
                                    ' matches.
                                    If .BoundObject = ParameterObjectType.PLight Then
                                        Try
                                            For y As Integer = 0 To CoreReference.NumberOfLights - 1

                                                If CoreReference(y) Is Nothing Then Continue For
                                                Try
                                                    If CoreReference(y).LightType = LightType.Point Then
                                                        If ViewPointLightIndex = .SemanticLookUpIndex Then
                                                            SetParameterFromHandle(.Handle, CoreReference(y).LightView, MatrixMethods.None)
                                                            Exit Select
                                                        End If
                                                        ViewPointLightIndex += 1
                                                    End If
                                                Catch ex As Exception
                                                End Try
                                            Next
                                            Exit Select
                                        Catch ex As Exception
                                            Exit Select
                                        End Try
                                    End If
                                    ' The spot scan leaves the loop with Exit For rather than Exit
                                    ' Select. Control continues past the Try to the closing Exit
                                    ' Select, so the outcome matches the two branches above.
                                    If .BoundObject = ParameterObjectType.SLight Then
                                        Try
                                            For y As Integer = 0 To CoreReference.NumberOfLights - 1

                                                If CoreReference(y) Is Nothing Then Continue For
                                                Try
                                                    If CoreReference(y).LightType = LightType.Spot Then
                                                        If ViewSpotLightIndex = .SemanticLookUpIndex Then
                                                            SetParameterFromHandle(.Handle, CoreReference(y).LightView, MatrixMethods.None)
                                                            ' The spot branch stops the light loop with Exit
                                                            ' For. The Exit Select after the Try then ends this
                                                            ' parameter.
                                                            Exit For
                                                        End If
                                                        ViewSpotLightIndex += 1
                                                    End If
                                                Catch ex As Exception
                                                End Try
                                            Next
                                        Catch ex As Exception
                                        End Try
                                        ' Reached whether or not a spot light matched.
                                        Exit Select
                                    End If
                                ' Projection mirrors the view case. It sends the camera projection
                                ' when there is no bound object, and otherwise the matching
                                ' light's LightProjection, found by counting lights of the bound
                                ' type.
                                Case 2 'Projection
                                    ProjectionDirectionalLightIndex = 0
                                    ProjectionPointLightIndex = 0
                                    ProjectionSpotLightIndex = 0
                                    If .BoundObject = ParameterObjectType.None Then
                                        SetParameterFromHandle(.Handle, CoreReference.Projection, MatrixMethods.None)
                                        Exit Select
                                    End If
                                    If .BoundObject = ParameterObjectType.DLight Then
                                        Try
                                            For y As Integer = 0 To CoreReference.NumberOfLights - 1

                                                If CoreReference(y) Is Nothing Then Continue For
                                                Try
                                                    If CoreReference(y).LightType = LightType.Directional Then
                                                        If ProjectionDirectionalLightIndex = .SemanticLookUpIndex Then
                                                            ' The same lookup index rule applies, but the
                                                            ' light's projection matrix is sent instead of its
                                                            ' view matrix.
                                                            SetParameterFromHandle(.Handle, CoreReference(y).LightProjection, MatrixMethods.None)
                                                            Exit Select
                                                        End If
                                                        ProjectionDirectionalLightIndex += 1
                                                    End If
                                                Catch ex As Exception
                                                End Try
                                            Next
                                            Exit Select
                                        Catch ex As Exception
                                            Exit Select
                                        End Try
                                    End If
                                    If .BoundObject = ParameterObjectType.PLight Then
                                        Try
                                            For y As Integer = 0 To CoreReference.NumberOfLights - 1

                                                If CoreReference(y) Is Nothing Then Continue For
                                                Try
                                                    If CoreReference(y).LightType = LightType.Point Then
                                                        If ProjectionPointLightIndex = .SemanticLookUpIndex Then
                                                            SetParameterFromHandle(.Handle, CoreReference(y).LightProjection, MatrixMethods.None)
                                                            Exit Select
                                                        End If
                                                        ProjectionPointLightIndex += 1
                                                    End If
                                                Catch ex As Exception
                                                End Try
                                            Next
                                            Exit Select
                                        Catch ex As Exception
                                            Exit Select
                                        End Try
                                    End If
                                    If .BoundObject = ParameterObjectType.SLight Then
                                        Try
                                            For y As Integer = 0 To CoreReference.NumberOfLights - 1

                                                If CoreReference(y) Is Nothing Then Continue For
                                                Try
                                                    If CoreReference(y).LightType = LightType.Spot Then
                                                        If ProjectionSpotLightIndex = .SemanticLookUpIndex Then
                                                            SetParameterFromHandle(.Handle, CoreReference(y).LightProjection, MatrixMethods.None)
                                                            ' Same as the spot view case: Exit For stops the
                                                            ' scan and the Exit Select below ends this
                                                            ' parameter.
                                                            Exit For
                                                        End If
                                                        ProjectionSpotLightIndex += 1
                                                    End If
                                                Catch ex As Exception
                                                End Try
                                            Next
                                        Catch ex As Exception
                                        End Try
                                        Exit Select
                                    End If
                                    ' This is reached for bound objects other than None and the
                                    ' three light types, and nothing is sent for them.
                                    Exit Select
                                Case 3 'WorldView
                                    ' Direct3D uses row vectors, so World * View * Projection
                                    ' applies World first. Matrix products are not commutative,
                                    ' and swapping the factors gives a different transform.
                                    SetParameterFromHandle(.Handle, CoreReference.World * CoreReference.View, MatrixMethods.None)
                                    Exit Select
                                Case 4 'ViewProjection
                                    ' View times Projection takes world-space positions straight
                                    ' to clip space.
                                    SetParameterFromHandle(.Handle, CoreReference.View * CoreReference.Projection, MatrixMethods.None)
                                    Exit Select
                                Case 5 'WorldViewProjection
                                    ' The product is rebuilt from the three current matrices on
                                    ' every call, so a change to World, View or Projection is seen
                                    ' the next time ApplySemantics runs.
                                    SetParameterFromHandle(.Handle, CoreReference.World * CoreReference.View * CoreReference.Projection, MatrixMethods.None)
                                    Exit Select
                                Case 6 'InverseWorld
                                    ' Only the source matrix is passed, and the flag asks for its
                                    ' inverse. The inverse of World maps world-space positions
                                    ' back to object space.
                                    SetParameterFromHandle(.Handle, CoreReference.World, MatrixMethods.Invert)
                                    Exit Select
                                Case 7 'InverseView
                                    ' Inverse view maps camera space to world space. Its
                                    ' translation is the camera position that case 22 sends on its
                                    ' own.
                                    SetParameterFromHandle(.Handle, CoreReference.View, MatrixMethods.Invert)
                                    Exit Select
                                Case 8 'InverseProjection
                                    ' Inverse projection takes clip-space points back to view
                                    ' space. With a perspective projection the result must still
                                    ' be divided by w.
                                    SetParameterFromHandle(.Handle, CoreReference.Projection, MatrixMethods.Invert)
                                    Exit Select
                                Case 9 'InverseWorldView
                                    ' The inverse is taken of the product. For row vectors, (World
                                    ' * View) inverted equals Invert(View) * Invert(World), which
                                    ' is not Invert(World) * Invert(View).
                                    SetParameterFromHandle(.Handle, CoreReference.World * CoreReference.View, MatrixMethods.Invert)
                                    Exit Select
                                Case 10 'InverseViewProjection
                                    SetParameterFromHandle(.Handle, CoreReference.View * CoreReference.Projection, MatrixMethods.Invert)
                                    Exit Select
                                Case 11 'InverseWorldViewProjection
                                    ' Inverse world-view-projection maps clip space all the way
                                    ' back to object space.
                                    SetParameterFromHandle(.Handle, CoreReference.World * CoreReference.View * CoreReference.Projection, MatrixMethods.Invert)
                                    Exit Select
                                Case 12 'TransposeWorld
                                    ' Transposing swaps rows and columns. A shader that puts the
                                    ' vector on the right of the matrix gets, with the transpose,
                                    ' the same result as a row vector on the left of the original.
                                    SetParameterFromHandle(.Handle, CoreReference.World, MatrixMethods.Transpose)
                                    Exit Select
                                Case 13 'TransposeView
                                    SetParameterFromHandle(.Handle, CoreReference.View, MatrixMethods.Transpose)
                                    Exit Select
                                Case 14 'TransposeProjection
                                    SetParameterFromHandle(.Handle, CoreReference.Projection, MatrixMethods.Transpose)
                                    Exit Select
                                Case 15 'TransposeWorldView
                                    SetParameterFromHandle(.Handle, CoreReference.World * CoreReference.View, MatrixMethods.Transpose)
                                    Exit Select
                                Case 16 'TransposeViewProjection
                                    SetParameterFromHandle(.Handle, CoreReference.View * CoreReference.Projection, MatrixMethods.Transpose)
                                    Exit Select
                                Case 17 'TransposeInverseView
                                    ' Inversion and transposition commute, so the order in which
                                    ' they are applied does not change the result. The inverse
                                    ' transpose of a transform's upper 3x3 part carries normals so
                                    ' they stay perpendicular to surfaces under non-uniform scale.
                                    SetParameterFromHandle(.Handle, CoreReference.View, MatrixMethods.InvertTranspose)
                                    Exit Select
                                Case 18 'TransposeInverseProjection
                                    SetParameterFromHandle(.Handle, CoreReference.Projection, MatrixMethods.InvertTranspose)
                                    Exit Select
                                Case 19 'TransposeInverseWorldView
                                    SetParameterFromHandle(.Handle, CoreReference.World * CoreReference.View, MatrixMethods.InvertTranspose)
                                    Exit Select
                                Case 20 'TransposeInverseViewProjection
                                    SetParameterFromHandle(.Handle, CoreReference.View * CoreReference.Projection, MatrixMethods.InvertTranspose)
                                    Exit Select
                                Case 21 'TransposeInverseWorldViewProjection
                                    SetParameterFromHandle(.Handle, CoreReference.World * CoreReference.View * CoreReference.Projection, MatrixMethods.InvertTranspose)
                                    Exit Select
                                ' This matches the camera position sent for camera-bound
                                ' parameters, but it is reached through the transformation
                                ' semantic instead.
                                Case 22 'CameraWorldPosi
                                    SetParameterFromHandle(.Handle, Matrix.Invert(CoreReference.View).Position)
                                    Exit Select
                            End Select
                        Catch ex As Exception
                        End Try
                    ' Texture semantics share one Try, so an exception from a texture read or send
                    ' is swallowed, and the parameter keeps its previous value. SemanticID 0 and
                    ' values above 7 match no case.
                    Case ParameterSemanticType.Texture
                        Try

                            Select Case .SemanticID
                                Case 2 'PixelSize
                                    ' The back buffer size is sent in pixels, not as a reciprocal.
                                    ' A 1280 by 720 buffer sends (1280, 720).
                                    SetParameterFromHandle(.Handle, New Vector2(CoreReference.BackBufferWidth, CoreReference.BackBufferHeight))

                                    Exit Select
                                Case 1 'RTT
                                    ' Render-to-texture binding needs the pass script. Without a
                                    ' script, Continue For moves straight to the next parameter,
                                    ' which also skips the reset of blocked below, so blocked
                                    ' keeps its current value.
                                    If Techniques1.Item(ActiveTechnique1).Passesdesc(PassID).Script Is Nothing Then Continue For
                                    ' A blocked parameter sends nothing this time, and the effect
                                    ' keeps the texture it already held.
                                    If .blocked = True Then
                                    ElseIf (Not Techniques1.Item(ActiveTechnique1).Passesdesc(PassID).Script.RenderTargetParameterIndices.Contains(i)) AndAlso .blocked = False AndAlso (.ParameterType = EffectParameterType.D3DTEXTURE) AndAlso Not .ParameterValue Is Nothing Then
                                        ' A value is sent only when four conditions hold: the
                                        ' parameter's own index i is not among the pass script's
                                        ' RenderTargetParameterIndices, it is not blocked, its
                                        ' type is D3DTEXTURE, and it holds a value. A parameter at
                                        ' index 2 with a script listing [2] is therefore not
                                        ' bound, while one at index 3 is.
                                        SetParameterFromHandle(.Handle, CType(.ParameterValue, Texture))
                                    End If
                                    ' Clearing blocked here means a block lasts for one call only.
                                    ' The next call binds the texture again unless something sets
                                    ' blocked first.
                                    .blocked = False
                                Case 3 'Texture
                                    ' Same slot rule as the material diffuse texture. Zero or
                                    ' below uses slot 0.
                                    If .BoundObjectID = 0 Or .BoundObjectID < 0 Then
                                        ' This read sits outside the inner Try but inside the
                                        ' Texture case's Try, so an exception still leaves only
                                        ' this parameter unsent.
                                        If (CoreReference.Texture(0)) IsNot Nothing Then
                                            SetParameterFromHandle(.Handle, CoreReference.Texture(0))
                                        End If
                                    Else
                                        Try
                                            If (CoreReference.Texture(.BoundObjectID)) IsNot Nothing Then
                                                SetParameterFromHandle(.Handle, CoreReference.Texture(.BoundObjectID))
                                            End If
                                        Catch ex As Exception
                                        End Try
                                    End If
                                Case 6 'Environment
                                    ' A null EnvironmentMap sends nothing, and the parameter keeps
                                    ' the texture it held before.
                                    If Not CoreReference.EnvironmentMap Is Nothing Then
                                        SetParameterFromHandle(.Handle, CoreReference.EnvironmentMap)
                                    End If
                                ' Depth is fed the environment map, exactly as the Environment
                                ' case is.
                                Case 7 'Depth
                                    'Like Environment
                                    If Not CoreReference.EnvironmentMap Is Nothing Then
                                        SetParameterFromHandle(.Handle, CoreReference.EnvironmentMap)
                                    End If

                                ' Normal and Height semantics send nothing here.
                                Case 4 'Normal
                                Case 5 'Height
                            End Select
                        Catch ex As Exception
                        End Try
                End Select

            End With
        Next
    End Sub
End Class
