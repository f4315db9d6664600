Imports MathNet.Numerics
Imports MathNet.Numerics.Distributions

Namespace Poisson
  ''' <summary>
  ''' The Poisson distribution taken at a real-valued count n.
  ''' </summary>
  Public Class continuous

    ''' <summary>
    ''' P(X &lt;= n) when cumulative, else lambda^n e^-lambda / Gamma(n + 1); 0 for n &lt; 0. With
    ''' useNormalApproximation the normal distribution with mean and variance lambda stands in.
    ''' </summary>
    Public Shared Function Probability(lambda As Double, n As Double, cumulative As Boolean, useNormalApproximation As Boolean) As Double
      If useNormalApproximation Then
        Dim norm As New Normal(lambda, Math.Sqrt(lambda))
        If cumulative Then Return norm.CumulativeDistribution(n)
        Return norm.Density(n)
      End If
      If n < 0 Then Return 0
      If cumulative Then Return SpecialFunctions.GammaUpperRegularized(n + 1.0, lambda)
      Return Math.Exp(n * Math.Log(lambda) - lambda - SpecialFunctions.GammaLn(n + 1.0))
    End Function

  End Class
End Namespace
