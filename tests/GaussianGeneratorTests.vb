Imports Xunit
Imports Nimbus

Public Class GaussianGeneratorTests
    <Fact>
    Public Sub ValuesHaveMeanZeroAndVarianceOne()
        Dim g As New GaussianGenerator()
        Dim n As Integer = 20000, sum As Double = 0, sq As Double = 0
        For i As Integer = 1 To n
            Dim v As Double = g.GetGaussianValue()
            sum += v : sq += v * v
        Next
        Dim mean As Double = sum / n
        Assert.InRange(mean, -0.05, 0.05)
        Assert.InRange(sq / n - mean * mean, 0.9, 1.1)
    End Sub
End Class
