' Stands in for the outside numeric library NumericalMethodsLibrary: only the least-squares line
' the plug-in's calibration uses. MathNet.Numerics does the fit.
Imports MathNet.Numerics

Namespace NumericalMethods.Approximation

    ''' <summary>
    ''' The least-squares line y = Slope * x + Intercept through the points added, fitted again on
    ''' each Add. With fewer than two points Slope, Intercept and CorrelationCoefficient are all 0.
    ''' </summary>
    Public Class LinearRegression
        Private ReadOnly _x As New List(Of Double)
        Private ReadOnly _y As New List(Of Double)
        Private _slope As Double
        Private _intercept As Double
        Private _correlation As Double

        Public Sub Add(x As Double, y As Double)
            _x.Add(x)
            _y.Add(y)
            If _x.Count >= 2 Then
                Dim line As (A As Double, B As Double) = Fit.Line(_x.ToArray(), _y.ToArray())
                _intercept = line.A
                _slope = line.B
                _correlation = Statistics.Correlation.Pearson(_x, _y)
            End If
        End Sub

        Public ReadOnly Property Slope As Double
            Get
                Return _slope
            End Get
        End Property

        Public ReadOnly Property Intercept As Double
            Get
                Return _intercept
            End Get
        End Property

        ''' <summary>Signed Pearson r of the points added.</summary>
        Public ReadOnly Property CorrelationCoefficient As Double
            Get
                Return _correlation
            End Get
        End Property
    End Class

End Namespace
