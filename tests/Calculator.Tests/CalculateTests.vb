Imports CalculationLib
Imports CalculationLib.GraphComponents
Imports Xunit

''' <summary>
''' One test a job of the plug-in, each through ICalculator.Calculate.
''' </summary>
Public Class CalculateTests

    <Fact>
    Public Sub QuantifiesSamplesFromTheCalibration()
        ' ValidRun holds no samples, so the two added here become SamplesResults(0) and
        ' SamplesResults(1), in the order they are added.
        Dim context As CalculationContext = ValidRun()
        ' Green 26.8 gives 10^4 internal-control copies; yellow 25.7 gives 10^4.5, 27.4 gives 10^4.
        AddSample(context, "Plasma_1", 26.8, 25.7)
        AddSample(context, "NotDetermined", 26.8, 27.4)

        Dim result As ResultContext = Calculate(context)

        Assert.Equal(E_RunStatus.Success, result.RunStatus)
        ' Plasma_1: L = 10^0.5 * CoeffB 2 * CoeffA_1 50 = 316.23; IU = L * LCopyCoeff 0.5.
        Dim plasma1 As EndResult = result.SamplesResults(0)
        ' The results are compared exactly, so they are expected as whole numbers: 316.23 must
        ' come back as 316, and 316.23 * 0.5 = 158.11 as 158.
        Assert.Equal(316, plasma1.TestResults("ResCopies").Result)
        Assert.Equal(158, plasma1.TestResults("ResME").Result)
        ' ResME 158 lies inside LinMin1ME 20 to LinMax1ME 100000, so no limit prefix is expected.
        Assert.Equal(E_DigitalResultPrefix.None, plasma1.TestResults("ResCopies").Prefix)
        ' Any other biomaterial: L = 1 * 2 * CoeffA_0_1 100 = 200.
        Dim other As EndResult = result.SamplesResults(1)
        Assert.Equal(200, other.TestResults("ResCopies").Result)
        Assert.Equal(100, other.TestResults("ResME").Result)
        ' ResME 100 lies inside LinMin0_1ME 30 to LinMax0_1ME 100000, so this sample is neither
        ' clamped nor an error.
        Assert.False(other.TestResults("ResCopies").IsError)
    End Sub

    <Fact>
    Public Sub ChecksTheCalibration()
        ' Only ValidRun's calibrators are judged here. With NewRun's limits (CorrCoeffMin 0.98,
        ' EffMin 0.9, EffMax 1.1), both the B group and the K group are expected to pass, so every
        ' repeat gets the OK message.
        Dim result As ResultContext = Calculate(ValidRun())

        For Each reagent As String In {"B1", "B2", "B3", "K1", "K2", "K3"}
            For Each repeat As EndResult In result.ReagentResults(reagent)
                Assert.False(repeat.TestResults("ResCopies").IsError)
                Assert.Equal("CalibratorOKMessageEng", repeat.TestResults("ResCopies").ErrorMessage1)
            Next
        Next
        ' The repeats' offsets leave the lines as they are and give r^2 = 65.34 / 65.40 in green,
        ' 69.36 / 69.42 in yellow; the efficiency is 10^(-1 / slope) - 1.
        Dim mix As AdditionalResultForMix = result.AdditionalMixResults("Mix1")
        Dim green As Dictionary(Of String, Double) = mix.ChannelResults("Green").Results
        ' These values are compared exactly, so they are expected already rounded, r to 4 places
        ' and efficiency to 3: for green, 10^(1 / 3.3) - 1 = 1.0092 becomes 1.009.
        Assert.Equal({0.9995, 40, -3.3, 1.009}, {green("CorrCoeff"), green("B"), green("K"), green("Efficiency")})
        Dim yellow As Dictionary(Of String, Double) = mix.ChannelResults("Yellow").Results
        ' Yellow: 10^(1 / 3.4) - 1 = 0.9684 becomes 0.968.
        Assert.Equal({0.9996, 41, -3.4, 0.968}, {yellow("CorrCoeff"), yellow("B"), yellow("K"), yellow("Efficiency")})

        Dim greenLine As GraphLine = result.Graphs("GreenCalibration").Components("CalibrationLine")
        ' The graph line holds the fitted K and B, compared to 9 decimals, and matches the channel
        ' results above.
        Assert.Equal(-3.3, greenLine.K, 9)
        Assert.Equal(40, greenLine.B, 9)
        Dim greenPoints As GraphPoints = result.Graphs("GreenCalibration").Components("CalibrationPoints")
        ' There are nine points, three levels times three repeats. The first is B1's repeat 0.1
        ' below the line: X = log10 1000 = 3 and Y = 30.1 - 0.1 = 30.
        Assert.Equal(9, greenPoints.Points.Count)
        Assert.Equal(3, greenPoints.Points(0).X, 9)
        Assert.Equal(30, greenPoints.Points(0).Y, 9)
        Dim yellowLine As GraphLine = result.Graphs("YellowCalibration").Components("CalibrationLine")
        Assert.Equal(-3.4, yellowLine.K, 9)
        Dim yellowPoints As GraphPoints = result.Graphs("YellowCalibration").Components("CalibrationPoints")
        Assert.Equal(9, yellowPoints.Points.Count)
        ' Points keep the order they were added, so index 8 is K3's last repeat: X = log10 100000
        ' = 5 and Y = 41 - 17 + 0.1 = 24.1.
        Assert.Equal(5, yellowPoints.Points(8).X, 9)
        Assert.Equal(24.1, yellowPoints.Points(8).Y, 9)
    End Sub

    <Fact>
    Public Sub JudgesTheNegativeControls()
        Dim context As CalculationContext = ValidRun()
        ' ValidRun already holds a clean Kminus and a Bminus at green 26.8, so each measure added
        ' here becomes index 1 of its list.
        AddMeasure(context, "Kminus", NoCt, 35)
        ' Green 38 gives 10^(2 / 3.3) = 4 internal-control copies, below C_VKOmax 100.
        AddMeasure(context, "Bminus", 38, NoCt)

        Dim result As ResultContext = Calculate(context)

        ' A K- control with no Ct in either channel passes.
        Assert.Equal("ControlOKMessageEng", result.ReagentResults("Kminus")(0).TestResults("ResCopies").ErrorMessage1)
        Dim contaminated As DigitalTestResult = result.ReagentResults("Kminus")(1).TestResults("ResCopies")
        Assert.True(contaminated.IsError)
        ' A yellow Ct of 35 in the K- control is read as contamination. The message's suffix is
        ' the Yellow channel's ChannelBinding1 or ChannelBinding2 followed by FailurePos "+".
        Assert.Equal("ContaminationMessageEng (HCV+)", contaminated.ErrorMessage1)
        Assert.Equal("ContaminationMessageRus (ВГС+)", contaminated.ErrorMessage2)
        Assert.Equal("ControlOKMessageEng", result.ReagentResults("Bminus")(0).TestResults("ResCopies").ErrorMessage1)
        Dim lowControl As DigitalTestResult = result.ReagentResults("Bminus")(1).TestResults("ResCopies")
        ' A low internal control in B- only earns a comment, not an error, whereas the same case
        ' in a sample is an error.
        Assert.False(lowControl.IsError)
        Assert.Equal("BminusVKOCommentEng", lowControl.ErrorMessage1)
        Assert.Equal("BminusVKOCommentRus", lowControl.ErrorMessage2)
    End Sub

    <Fact>
    Public Sub JudgesThePositiveControls()
        Dim context As CalculationContext = ValidRun()
        ' Yellow 30.8: 10^-1 * 2 * CoeffA_0_1 100 = 20 copies, below PC2min 1000.
        AddMeasure(context, "PC2", 26.8, 30.8)

        Dim result As ResultContext = Calculate(context)

        ' ValidRun's PC1 has yellow 29.1, which gives (41 - 29.1) / 3.4 = 3.5, so 10^-0.5 * 2 *
        ' 100 = 63 copies, inside PC1min 10 to PC1max 1000.
        Dim pc1 As DigitalTestResult = result.ReagentResults("PC1")(0).TestResults("ResCopies")
        Assert.False(pc1.IsError)
        Assert.Equal("ControlOKMessageEng", pc1.ErrorMessage1)
        ' This is index 1 because ValidRun's PC2 is index 0: its yellow 24.0 gives 10^1 * 200 =
        ' 2000 copies, inside PC2min 1000 to PC2max 100000.
        Dim pc2 As DigitalTestResult = result.ReagentResults("PC2")(1).TestResults("ResCopies")
        Assert.True(pc2.IsError)
        Assert.Equal("SampleReorderCommentEng", pc2.ErrorMessage1)
        Assert.Equal("SampleReorderCommentRus", pc2.ErrorMessage2)
    End Sub

    <Fact>
    Public Sub RejectsARunWithoutData()
        ' NewRun has no measurements, so the only calibrators are B1 and K1, and they, like every
        ' other measure here, are at NoCt (positive infinity).
        Dim context As CalculationContext = NewRun()
        For Each reagent As String In {"B1", "K1", "Bminus", "Kminus", "PC1", "PC2"}
            AddMeasure(context, reagent, NoCt, NoCt)
        Next
        AddSample(context, "Plasma", NoCt, NoCt)

        Dim result As ResultContext = Calculate(context)

        ' With no Ct anywhere, the run is expected to fail with the no-data message rather than a
        ' calibrator message.
        Assert.Equal(E_RunStatus.Failure, result.RunStatus)
        Assert.Equal("NoDataErrorMessageEng", result.ErrorMessage1)
        Assert.Equal("NoDataErrorMessageRus", result.ErrorMessage2)
    End Sub

End Class
