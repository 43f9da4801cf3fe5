Imports CalculationLib
Imports Xunit

Public Class CalculateTests

    <Fact>
    Public Sub QuantifiesSamplesFromTheCalibration()
        Dim context As CalculationContext = ValidRun()
        ' Green 26.8 gives 10^4 internal-control copies; yellow 25.15 gives 10^4.5.
        AddSample(context, "Plasma_1", 26.8, 25.15)
        AddSample(context, "NotDetermined", 26.8, 26.8)

        Dim result As ResultContext = Calculate(context)

        Assert.Equal(E_RunStatus.Success, result.RunStatus)
        ' Plasma_1: L = 10^0.5 * CoeffB 2 * CoeffA_1 50 = 316.23; IU = L * LCopyCoeff 0.5.
        Dim plasma1 As EndResult = result.SamplesResults(0)
        Assert.Equal(316, plasma1.TestResults("ResCopies").Result)
        Assert.Equal(158, plasma1.TestResults("ResME").Result)
        Assert.Equal(E_DigitalResultPrefix.None, plasma1.TestResults("ResCopies").Prefix)
        ' Any other biomaterial: L = 1 * 2 * CoeffA_0_1 100 = 200.
        Dim other As EndResult = result.SamplesResults(1)
        Assert.Equal(200, other.TestResults("ResCopies").Result)
        Assert.Equal(100, other.TestResults("ResME").Result)
        Assert.False(other.TestResults("ResCopies").IsError)
    End Sub

End Class
