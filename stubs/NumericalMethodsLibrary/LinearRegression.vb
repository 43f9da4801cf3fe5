' Stands in for the outside numeric library NumericalMethodsLibrary: only the least-squares line
' the plug-in's calibration uses. MathNet.Numerics does the fit.
Imports MathNet.Numerics

Namespace NumericalMethods.Approximation

    ''' <summary>
    ''' The least-squares line y = Slope * x + Intercept through the points added. With fewer than
    ''' two points Slope, Intercept and CorrelationCoefficient are all 0.
    ''' </summary>
    Public Class LinearRegression
        Private ReadOnly _x As New List(Of Double)
        Private ReadOnly _y As New List(Of Double)

        Public Sub Add(x As Double, y As Double)
            _x.Add(x)
            _y.Add(y)
        End Sub

        Public ReadOnly Property Slope As Double
            Get
                Return If(_x.Count < 2, 0, Fit.Line(_x.ToArray(), _y.ToArray()).Item2)
            End Get
        End Property

        Public ReadOnly Property Intercept As Double
            Get
                Return If(_x.Count < 2, 0, Fit.Line(_x.ToArray(), _y.ToArray()).Item1)
            End Get
        End Property

        ''' <summary>Signed Pearson r of the points added.</summary>
        Public ReadOnly Property CorrelationCoefficient As Double
            Get
                Return If(_x.Count < 2, 0, Statistics.Correlation.Pearson(_x, _y))
            End Get
        End Property
    End Class

End Namespace
