Option Explicit On

''' <summary>
''' Mouse state is held by value, so each copy keeps its own Z. Wheel steps applied to one copy
''' never reach another.
''' </summary>
Public Structure MouseEvent
    Friend Button1 As MouseButtons
    Friend Y1 As Integer
    Friend X1 As Integer
    Friend Delta1 As Integer
    Friend Clicks1 As Integer
    Friend Z As Single
    Friend Indent As Single


    ''' <summary>
    ''' Gets or sets as MouseButton vallue that represends the mouse button that is saved in the structure
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Button() As MouseButtons
        Get
            Return Button1
        End Get
        Set(ByVal value As MouseButtons)
            Button1 = value
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the value that indicates the value that is added to the Z value for every wheel indent that the user
    ''' either pushes up or down. A value of zero is ignored.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ValuePerWheelIndent() As Single

        Get
            Return Me.Indent
        End Get
        Set(ByVal value As Single)
            ' A zero assignment is dropped and the previous step size is kept. Until a nonzero
            ' value is set, Indent stays 0 and wheel input leaves Z unchanged.
            If Not value = 0 Then Indent = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the X screen value
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property X() As Integer
        Get
            Return X1
        End Get
        Set(ByVal value As Integer)
            X1 = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets the Y screen value
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Y() As Integer
        Get
            Return Y1
        End Get
        Set(ByVal value As Integer)
            Y1 = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value that indicates the intensity of the wheel vallue. 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Delta() As Integer
        Get
            Return Delta1
        End Get
        Set(ByVal value As Integer)
            Delta1 = value

            ' Only the sign of Delta counts: any negative value moves Z down one step, any
            ' positive value moves it up one step, and 0 leaves it alone. Every assignment steps
            ' again, so setting Delta to 120 twice with a step of 0.5 raises Z by 1.0.
            If Delta1 < 0 Then
                Z = Z - Indent
            ElseIf Delta1 > 0 Then
                Z = Z + Indent
            End If

        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value that indicatges the number of times the mouse button was pressed, Eg "Double clicks"
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Clicks() As Integer
        Get
            Return Clicks1
        End Get
        Set(ByVal value As Integer)
            Clicks1 = value
        End Set
    End Property


    ''' <summary>
    ''' Gets a <see cref="Vector3"></see> structure that is the unprojected mouse cursor screen coordinates into world 
    ''' coordinates.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WorldPosition() As Vector3

        ' Unprojection reads the core's viewport and matrices. It runs only when a core reference
        ' exists and reports Created; otherwise Nothing is returned.
        If StrongInternals.CoreReference Is Nothing Then Return Nothing

        If StrongInternals.CoreReference.Created = False Then
            Return Nothing
        Else
            ' Integer screen X and Y are widened to Single, and the accumulated wheel Z is used as
            ' the depth coordinate.
            Dim Vec As New Vector3(X1, Y1, Z)
            Return Vector3.Unproject(Vec, StrongInternals.CoreReference.ViewPort, _
            StrongInternals.CoreReference.Projection, _
            StrongInternals.CoreReference.View, _
            StrongInternals.CoreReference.World)
        End If
    End Function
End Structure
