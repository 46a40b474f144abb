''' <summary>
''' Fills VertexFormatsList on load with the names of the DeclarationUsage values, leaving out those
''' whose numeric values are 9, 2, 11, 4 and 8. SetFormat copies the usage of each element of a
''' vertex declaration into VertexFormatsToSave, in order. It stops at the first element whose type
''' is Unused, which is how a Direct3D declaration marks its end.
''' </summary>
Public Class SaveVertexFormatOptions
    Inherits System.Windows.Forms.Form

    Private Sub SaveVertexFormatOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim names As String() = [Enum].GetNames(GetType(Microsoft.DirectX.Direct3D.DeclarationUsage))
        Dim values As Integer() = [Enum].GetValues(GetType(Microsoft.DirectX.Direct3D.DeclarationUsage))
        Dim I As Integer
        For I = 0 To (names.Length - 1)
            If values(I) <> 9 And values(I) <> 2 And values(I) <> 11 And values(I) <> 4 And values(I) <> 8 Then
                    VertexFormatsList.Items.Add(names(I))
            End If
        Next
        names = Nothing
        values = Nothing
    End Sub

    Public Sub SetFormat(ByVal format As Microsoft.DirectX.Direct3D.VertexElement())
        Dim I As Integer = 0
        For I = 0 To (format.Length - 1)
            If format(I).DeclarationType <> Microsoft.DirectX.Direct3D.DeclarationType.Unused Then
                VertexFormatsToSave.Items.Add(format(I).DeclarationUsage.ToString)
            Else
                Exit For
            End If

        Next I
    End Sub

End Class
