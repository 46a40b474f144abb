''' <summary>
''' Describes the available screen modes and the chosen one. The Friend constructor pairs the
''' height, width and refresh-rate lists by index into ScreensSizes entries, so the width and rate
''' lists must be at least as long as the height list. SelectedSize builds a new ScreensSizes from
''' the three selected fields on each get. Its setter ignores any mode under 300 in width or height:
''' 640x480 is accepted, but 200x600 leaves the selection unchanged. ScreensSizes equality compares
''' height, width and refresh rate.
''' </summary>
Public Structure SupportedScreens

    Friend HeightCol As List(Of Integer)
    Friend WidhtCol As List(Of Integer)
    Friend SizeCol As List(Of ScreensSizes)
    Friend SelHeight As Integer
    Friend selWidht As Integer
    Friend Refreshrates As List(Of Integer)
    Friend SelRate As Integer
    Friend Sub New(ByVal HeightCol1 As List(Of Integer), ByVal widhtcol1 As List(Of Integer), ByVal RefreshRate As List(Of Integer), ByVal SelectedHeight1 As Integer, ByVal SelectedWidht As Integer, ByVal SelectedRes As Integer)
        HeightCol = HeightCol1
        WidhtCol = widhtcol1
        SelHeight = SelectedHeight1
        selWidht = SelectedWidht
        SelRate = SelectedRes
        SizeCol = New List(Of ScreensSizes)
        For i As Integer = 0 To HeightCol.Count - 1
            SizeCol.Add(New ScreensSizes(HeightCol(i), WidhtCol(i), RefreshRate(i)))
        Next
    End Sub

    Public ReadOnly Property AvailableScreenSizes() As List(Of ScreensSizes)
        Get
            Return SizeCol
        End Get
    End Property
    Public Property SelectedSize() As ScreensSizes
        Get
            Return New ScreensSizes(SelHeight, selWidht, Me.SelRate)
        End Get
        Set(ByVal value As ScreensSizes)
            If value.Width < 300 OrElse value.Height < 300 Then Exit Property
            SelHeight = value.Height
            selWidht = value.Width
            SelRate = value.RefreshRate
        End Set
    End Property


    Public Structure ScreensSizes
        Public Sub New(ByVal Height As Integer, ByVal Width As Integer, ByVal RefreshRate As Integer)
            Height1 = Height
            Width1 = Width
            Refresh1 = RefreshRate
        End Sub
        Private Height1 As Integer
        Private Width1 As Integer
        Private Refresh1 As Integer
        Public Property Height() As Integer
            Get
                Return Height1
            End Get
            Set(ByVal value As Integer)
                Height1 = value
            End Set
        End Property
        Public Property Width() As Integer
            Get
                Return Width1
            End Get
            Set(ByVal value As Integer)
                Width1 = value
            End Set
        End Property
        Public Property RefreshRate() As Integer
            Get
                Return Refresh1
            End Get
            Set(ByVal value As Integer)
                Refresh1 = value
            End Set
        End Property
        Public Shared Operator =(ByVal Left As ScreensSizes, ByVal Right As ScreensSizes) As Boolean
            If Left.Height1 <> Right.Height1 Then Return False
            If Left.Refresh1 <> Right.Refresh1 Then Return False
            If Left.Width1 <> Right.Width1 Then Return False
            Return True
        End Operator
        Public Shared Operator <>(ByVal Left As ScreensSizes, ByVal Right As ScreensSizes) As Boolean
            If Left.Height1 <> Right.Height1 Then Return True
            If Left.Refresh1 <> Right.Refresh1 Then Return True
            If Left.Width1 <> Right.Width1 Then Return True
            Return False
        End Operator
        Public Overrides Function ToString() As String
            Return "W: " & Me.Width1.ToString & " H: " & Me.Height1.ToString & " R: " & Me.Refresh1.ToString
        End Function
    End Structure
End Structure
