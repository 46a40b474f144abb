''' <summary>
''' Approximates a standard normal sample by summing four uniform random integers, then scaling and
''' shifting the sum so it has mean zero and variance one.
''' </summary>
Public Class GaussianGenerator

    Private Arand As Integer = Integer.MaxValue - 1
    Private GaussAdd As Double = Math.Sqrt(12)
    Private numer As Double = GaussAdd + GaussAdd
    Private denom As Double = 4.0 * Arand
    Private rand As New Random()

    Public Function GetGaussianValue() As Double
        Dim result As Double = 0
        For i As Integer = 1 To 4
            result += rand.Next(Arand)
        Next
        ' Maps the sum's range of 0 up to 4·Arand onto −√12 up to √12, so results never reach
        ' beyond about ±3.46.
        Return result * numer / denom - GaussAdd
    End Function
End Class
