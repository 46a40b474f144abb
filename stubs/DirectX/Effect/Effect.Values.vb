' Stand-in for Managed DirectX 9: the values an Effect keeps for its parameters and annotations. Numbers are kept
' per component, from the text's initial values on; a value set is read back as set.
Imports System.Linq

Namespace Microsoft.DirectX.Direct3D

    Partial Public Class Effect

        Private Sub Store(ByVal handle As EffectHandle, ByVal data As Single())
            Dim n As EffectNode = ParameterNode(handle)
            If n.Class = ParameterClass.Object Then Throw Fail("'" & n.Name & "' holds no numbers.")
            n.Store(data, 0)
        End Sub

        Private Function Load(ByVal handle As EffectHandle, ByVal count As Integer) As Single()
            Return ParameterNode(handle).Read(count)
        End Function

        Private Shared Function MatrixValues(ByVal m As Matrix) As Single()
            Return New Single() {m.M11, m.M12, m.M13, m.M14, m.M21, m.M22, m.M23, m.M24, m.M31, m.M32, m.M33, m.M34, m.M41, m.M42, m.M43, m.M44}
        End Function

#Region "SetValue"
        Public Sub SetValue(ByVal parameter As EffectHandle, ByVal value As Boolean)
            Store(parameter, New Single() {If(value, 1.0F, 0.0F)})
        End Sub

        Public Sub SetValue(ByVal parameter As EffectHandle, ByVal value As Boolean())
            Store(parameter, Array.ConvertAll(value, Function(b) If(b, 1.0F, 0.0F)))
        End Sub

        Public Sub SetValue(ByVal parameter As EffectHandle, ByVal value As Integer)
            ' The integer is kept as a Single, so a value above 16777216 may not read back
            ' exactly: 16777217 comes back as 16777216. Direct3DX keeps int parameters as
            ' integers.
            Store(parameter, New Single() {value})
        End Sub

        Public Sub SetValue(ByVal parameter As EffectHandle, ByVal value As Integer())
            Store(parameter, Array.ConvertAll(value, Function(i) CSng(i)))
        End Sub

        Public Sub SetValue(ByVal parameter As EffectHandle, ByVal value As Single)
            Store(parameter, New Single() {value})
        End Sub

        Public Sub SetValue(ByVal parameter As EffectHandle, ByVal value As Single())
            Store(parameter, value)
        End Sub

        Public Sub SetValue(ByVal parameter As EffectHandle, ByVal value As Vector4)
            Store(parameter, New Single() {value.X, value.Y, value.Z, value.W})
        End Sub

        ''' <summary>Each vector fills one element of the parameter (its first Columns components).</summary>
        Public Sub SetValue(ByVal parameter As EffectHandle, ByVal value As Vector4())
            Dim n As EffectNode = ParameterNode(parameter)
            Dim width As Integer = n.Rows * n.Columns
            Dim data As New List(Of Single)
            For Each v As Vector4 In value
                data.AddRange(New Single() {v.X, v.Y, v.Z, v.W}.Take(width))
            Next
            Store(parameter, data.ToArray())
        End Sub

        Public Sub SetValue(ByVal parameter As EffectHandle, ByVal value As ColorValue)
            Store(parameter, New Single() {value.Red, value.Green, value.Blue, value.Alpha})
        End Sub

        Public Sub SetValue(ByVal parameter As EffectHandle, ByVal value As ColorValue())
            SetValue(parameter, Array.ConvertAll(value, Function(c) New Vector4(c.Red, c.Green, c.Blue, c.Alpha)))
        End Sub

        ''' <summary>A matrix fills the parameter's rows and columns from its top-left corner.</summary>
        Public Sub SetValue(ByVal parameter As EffectHandle, ByVal value As Matrix)
            SetValue(parameter, New Matrix() {value})
        End Sub

        Public Sub SetValue(ByVal parameter As EffectHandle, ByVal value As Matrix())
            Dim n As EffectNode = ParameterNode(parameter)
            Dim data As New List(Of Single)
            For Each m As Matrix In value
                Dim all As Single() = MatrixValues(m)
                For r As Integer = 0 To n.Rows - 1
                    For c As Integer = 0 To n.Columns - 1
                        data.Add(all(r * 4 + c))
                    Next
                Next
            Next
            Store(parameter, data.ToArray())
        End Sub

        Public Sub SetValue(ByVal parameter As EffectHandle, ByVal value As BaseTexture)
            Dim n As EffectNode = ParameterNode(parameter)
            If n.Type < ParameterType.Texture OrElse n.Type > ParameterType.TextureCube Then Throw Fail("'" & n.Name & "' is not a texture.")
            n.Obj = value
        End Sub

        Public Sub SetValue(ByVal parameter As EffectHandle, ByVal value As String)
            Dim n As EffectNode = ParameterNode(parameter)
            If n.Type <> ParameterType.String Then Throw Fail("'" & n.Name & "' is not a string.")
            n.Text = value
        End Sub
#End Region

#Region "GetValue"
        Public Function GetValueBoolean(ByVal parameter As EffectHandle) As Boolean
            Return Load(parameter, 1)(0) <> 0
        End Function

        Public Function GetValueBooleanArray(ByVal parameter As EffectHandle, ByVal count As Integer) As Boolean()
            Return Array.ConvertAll(Load(parameter, count), Function(v) v <> 0)
        End Function

        Public Function GetValueInteger(ByVal parameter As EffectHandle) As Integer
            Return CInt(Math.Truncate(Load(parameter, 1)(0)))
        End Function

        Public Function GetValueIntegerArray(ByVal parameter As EffectHandle, ByVal count As Integer) As Integer()
            Return Array.ConvertAll(Load(parameter, count), Function(v) CInt(Math.Truncate(v)))
        End Function

        Public Function GetValueFloat(ByVal parameter As EffectHandle) As Single
            Return Load(parameter, 1)(0)
        End Function

        Public Function GetValueFloatArray(ByVal parameter As EffectHandle, ByVal count As Integer) As Single()
            Return Load(parameter, count)
        End Function

        Public Function GetValueVector(ByVal parameter As EffectHandle) As Vector4
            Return GetValueVectorArray(parameter, 1)(0)
        End Function

        ''' <summary>One vector per element; components past the parameter's width are 0.</summary>
        Public Function GetValueVectorArray(ByVal parameter As EffectHandle, ByVal count As Integer) As Vector4()
            Dim n As EffectNode = ParameterNode(parameter)
            Dim width As Integer = Math.Max(1, Math.Min(4, n.Rows * n.Columns))
            Dim all As Single() = n.Read(width * count)
            Dim r(count - 1) As Vector4
            For i As Integer = 0 To count - 1
                Dim v(3) As Single
                Array.Copy(all, i * width, v, 0, width)
                r(i) = New Vector4(v(0), v(1), v(2), v(3))
            Next
            Return r
        End Function

        ''' <summary>The parameter's rows and columns in the top-left corner of a zero matrix.</summary>
        Public Function GetValueMatrix(ByVal parameter As EffectHandle) As Matrix
            Dim n As EffectNode = ParameterNode(parameter)
            Dim all As Single() = n.Read(n.Rows * n.Columns)
            Dim v(15) As Single
            For r As Integer = 0 To n.Rows - 1
                For c As Integer = 0 To n.Columns - 1
                    v(r * 4 + c) = all(r * n.Columns + c)
                Next
            Next
            Dim m As New Matrix
            m.M11 = v(0) : m.M12 = v(1) : m.M13 = v(2) : m.M14 = v(3)
            m.M21 = v(4) : m.M22 = v(5) : m.M23 = v(6) : m.M24 = v(7)
            m.M31 = v(8) : m.M32 = v(9) : m.M33 = v(10) : m.M34 = v(11)
            m.M41 = v(12) : m.M42 = v(13) : m.M43 = v(14) : m.M44 = v(15)
            Return m
        End Function

        Public Function GetValueString(ByVal parameter As EffectHandle) As String
            Dim n As EffectNode = ParameterNode(parameter)
            If n.Type <> ParameterType.String Then Throw Fail("'" & n.Name & "' is not a string.")
            Return n.Text
        End Function
#End Region

    End Class

End Namespace
