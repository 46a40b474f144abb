''' <summary>
''' Camera whose Position and Target setters clamp each axis against a restriction. A value at or
''' beyond an end of an axis range is refused for that axis, and a positive step limit caps upward
''' moves. Both setters then recompute ZoomValue from position and target; Zoom checks that value
''' against its own range before moving the eye along the view's forward direction. Update derives
''' the up vector from the position and the restriction's Right vector.
''' </summary>
Public Class ConstrainedCamera
    Inherits Camera
    Friend MyRestriction As CameraRestriction
    ''' <summary>
    ''' Starts at 0 and stays there until Position or Target is set, so a Zoom before that checks
    ''' its range against 0. Zoom lowers it by the amount moved.
    ''' </summary>
    Friend ZoomValue As Single
    Public Sub New(ByVal Restriction As CameraRestriction)
        MyBase.New(CameraType.ConstrainedCamera)
        MyRestriction = Restriction
    End Sub

    <System.ComponentModel.Category("Behavior")> _
    Public Property Restriction() As CameraRestriction
        Get
            Return MyRestriction
        End Get
        Set(ByVal value As CameraRestriction)
            MyRestriction = value
        End Set
    End Property

    <System.ComponentModel.Category("Transformation")> _
    Public Overrides Property Position() As Vector3
        Get
            Return MyBase.Position
        End Get
        Set(ByVal value As Vector3)
            Dim NewLoc As Vector3 = value

            ' With a step limit, increases of at least MaxChangeX that end in range move exactly
            ' MaxChangeX, for example X 0, limit 1, new 5 gives 1. Smaller or negative moves are
            ' only range checked.
            If MyRestriction.MaxChangeX > 0.0F Then
                If NewLoc.X - MyBase.Position.X >= MyRestriction.MaxChangeX Then
                    ' The range test uses the requested value, not the stepped one. Example: X 1,
                    ' limit 1, range -5 to 3, new X 5. Since 5 is outside the range, X stays 1,
                    ' although the stepped value 2 would fit.
                    If NewLoc.X <= MyRestriction.RestrictX.Min OrElse NewLoc.X >= MyRestriction.RestrictX.Max Then
                        NewLoc.X = MyBase.Position.X
                    Else
                        NewLoc.X = MyBase.Position.X + MyRestriction.MaxChangeX
                    End If
                ElseIf NewLoc.X <= MyRestriction.RestrictX.Min OrElse NewLoc.X >= MyRestriction.RestrictX.Max Then
                    NewLoc.X = MyBase.Position.X
                End If
            Else
                ' The ends of a range count as outside: with a range of -5 to 5, a new X of 5 is
                ' refused. A range whose Min is not below its Max refuses every value and freezes
                ' that axis.
                If NewLoc.X <= MyRestriction.RestrictX.Min OrElse NewLoc.X >= MyRestriction.RestrictX.Max Then
                    NewLoc.X = MyBase.Position.X
                End If
            End If

            If MyRestriction.MaxChangeY > 0.0F Then
                If NewLoc.Y - MyBase.Position.Y >= MyRestriction.MaxChangeY Then
                    If NewLoc.Y <= MyRestriction.RestrictY.Min OrElse NewLoc.Y >= MyRestriction.RestrictY.Max Then
                        NewLoc.Y = MyBase.Position.Y
                    Else
                        NewLoc.Y = MyBase.Position.Y + MyRestriction.MaxChangeY
                    End If
                ElseIf NewLoc.Y <= MyRestriction.RestrictY.Min OrElse NewLoc.Y >= MyRestriction.RestrictY.Max Then
                    NewLoc.Y = MyBase.Position.Y
                End If
            Else
                If NewLoc.Y <= MyRestriction.RestrictY.Min OrElse NewLoc.Y >= MyRestriction.RestrictY.Max Then
                    NewLoc.Y = MyBase.Position.Y
                End If
            End If

            If MyRestriction.MaxChangeZ > 0.0F Then
                If NewLoc.Z - MyBase.Position.Z >= MyRestriction.MaxChangeZ Then
                    If NewLoc.Z <= MyRestriction.RestrictZ.Min OrElse NewLoc.Z >= MyRestriction.RestrictZ.Max Then
                        NewLoc.Z = MyBase.Position.Z
                    Else
                        NewLoc.Z = MyBase.Position.Z + MyRestriction.MaxChangeZ
                    End If
                ElseIf NewLoc.Z <= MyRestriction.RestrictZ.Min OrElse NewLoc.Z >= MyRestriction.RestrictZ.Max Then
                    NewLoc.Z = MyBase.Position.Z
                End If
            Else
                If NewLoc.Z <= MyRestriction.RestrictZ.Min OrElse NewLoc.Z >= MyRestriction.RestrictZ.Max Then
                    NewLoc.Z = MyBase.Position.Z
                End If
            End If

            ' If the clamped point equals the target, the position is left unchanged, so this
            ' setter never puts the eye on its target.
            If Not NewLoc = MyBase.Target Then MyBase.Position = NewLoc

            ' Recomputed even when the move was refused, so it always matches the stored position
            ' and target.
            ZoomValue = MathAide.Distance(Position1, Target1)

            Transformed = True
        End Set
    End Property

    ''' <summary>
    ''' Same rules as Position, except that X tests with a strict greater-than. A step of exactly
    ''' MaxChangeTX on X is therefore range checked as a smaller move.
    ''' </summary>
    <System.ComponentModel.Category("Transformation")> _
    Public Overrides Property Target() As Vector3
        Get
            Return MyBase.Target
        End Get
        Set(ByVal value As Vector3)
            Dim NewLook As Vector3
            NewLook = value

            If MyRestriction.MaxChangeTX > 0.0F Then
                If NewLook.X - MyBase.Target.X > MyRestriction.MaxChangeTX Then
                    If NewLook.X <= MyRestriction.RestrictTX.Min OrElse NewLook.X >= MyRestriction.RestrictTX.Max Then
                        NewLook.X = MyBase.Target.X
                    Else
                        NewLook.X = MyBase.Target.X + MyRestriction.MaxChangeTX
                    End If
                ElseIf NewLook.X <= MyRestriction.RestrictTX.Min OrElse NewLook.X >= MyRestriction.RestrictTX.Max Then
                    NewLook.X = MyBase.Target.X
                End If
            Else
                If NewLook.X <= MyRestriction.RestrictTX.Min OrElse NewLook.X >= MyRestriction.RestrictTX.Max Then
                    NewLook.X = MyBase.Target.X
                End If
            End If

            If MyRestriction.MaxChangeTY > 0.0F Then
                If NewLook.Y - MyBase.Target.Y >= MyRestriction.MaxChangeTY Then
                    If NewLook.Y <= MyRestriction.RestrictTY.Min OrElse NewLook.Y >= MyRestriction.RestrictTY.Max Then
                        NewLook.Y = MyBase.Target.Y
                    Else
                        NewLook.Y = MyBase.Target.Y + MyRestriction.MaxChangeTY
                    End If
                ElseIf NewLook.Y <= MyRestriction.RestrictTY.Min OrElse NewLook.Y >= MyRestriction.RestrictTY.Max Then
                    NewLook.Y = MyBase.Target.Y
                End If
            Else
                If NewLook.Y <= MyRestriction.RestrictTY.Min OrElse NewLook.Y >= MyRestriction.RestrictTY.Max Then
                    NewLook.Y = MyBase.Target.Y
                End If
            End If

            If MyRestriction.MaxChangeTZ > 0.0F Then
                If NewLook.Z - MyBase.Target.Z >= MyRestriction.MaxChangeTZ Then
                    If NewLook.Z <= MyRestriction.RestrictTZ.Min OrElse NewLook.Z >= MyRestriction.RestrictTZ.Max Then
                        NewLook.Z = MyBase.Target.Z
                    Else
                        NewLook.Z = MyBase.Target.Z + MyRestriction.MaxChangeTZ
                    End If
                ElseIf NewLook.Z <= MyRestriction.RestrictTZ.Min OrElse NewLook.Z >= MyRestriction.RestrictTZ.Max Then
                    NewLook.Z = MyBase.Target.Z
                End If
            Else
                If NewLook.Z <= MyRestriction.RestrictTZ.Min OrElse NewLook.Z >= MyRestriction.RestrictTZ.Max Then
                    NewLook.Z = MyBase.Target.Z
                End If
            End If

            ' Unlike Position, there is no check here against the eye point.
            If Not NewLook = MyBase.Target Then
                MyBase.Target = NewLook
            End If

            ZoomValue = MathAide.Distance(Position1, Target1)

            Transformed = True
        End Set
    End Property

    ''' <summary>
    ''' Value is capped by MaxChangeZoom only from above, so negative values pass uncapped. The move
    ''' is refused whole if ZoomValue minus Value leaves the zoom range, and the range ends count as
    ''' inside. Example without a cap: ZoomValue 10, range 2 to 20. A Value of 3 gives 7 and
    ''' proceeds; a Value of 9 gives 1 and is refused.
    ''' </summary>
    Public Sub Zoom(ByVal Value As Single)
        If MyRestriction.MaxChangeZoom > 0.0F Then
            If Value > MyRestriction.MaxChangeZoom Then
                Value = MyRestriction.MaxChangeZoom
            End If
        End If

        If MyRestriction.RestrictZoom.Min = 0.0F And MyRestriction.RestrictZoom.Max = 0.0F Then
            'Do nothing. There is no restriction for Zoom.
        ElseIf MyRestriction.RestrictZoom.Min < MyRestriction.RestrictZoom.Max Then
            If ZoomValue - Value < MyRestriction.RestrictZoom.Min Then
                'Exceeds lower limit. Zoom is cancelled.
                Exit Sub
            ElseIf ZoomValue - Value > MyRestriction.RestrictZoom.Max Then
                'Exceeds upper limit. Zoom is cancelled.
                Exit Sub
            End If
        Else
            ' With Min above Max the limits act swapped: for Min 20 and Max 2, results above 20 or
            ' below 2 are refused.
            If ZoomValue - Value > MyRestriction.RestrictZoom.Min Then
                'Exceeds lower limit. Zoom is cancelled.
                Exit Sub
            ElseIf ZoomValue - Value < MyRestriction.RestrictZoom.Max Then
                'Exceeds upper limit. Zoom is cancelled.
                Exit Sub
            End If
        End If

        ' The eye moves without the Position setter's axis limits, and the target stays put. When
        ' the view's forward direction equals Vector3.Empty, the eye moves along the line from the
        ' origin through itself instead.
        If ViewMatrix.Forward = Vector3.Empty Then
            Position1 += Vector3.Normalize(Position1) * Value
            ZoomValue -= Value
        Else
            Position1 += ViewMatrix.Forward * Value
            ZoomValue -= Value
        End If

        Transformed = True
    End Sub

    Public Function GetZoomValue() As Single
        Return ZoomValue
    End Function

    Public Overrides Sub Update()
        If Animated = False Then
            ' Up is the normalized cross product of the eye position, taken from the origin, and
            ' the restriction's Right vector. The lens is not rebuilt here.
            Up1 = Vector3.Normalize(Vector3.Cross(Position, MyRestriction.Right))
            ViewMatrix = Matrix.LookAtLH( _
                                        Position1, _
                                        Target1, _
                                        Up1)
            StrongInternals.CoreReference.View = ViewMatrix
            Transformed = False
        Else
            MyBase.Update()
        End If
    End Sub
End Class
