Imports CalculationLib
Imports Xunit

''' <summary>
''' The rules the jobs rest on: calibration checks, samples' ranges, the K- control.
''' </summary>
Public Class RuleTests

    ''' <summary>
    ''' Green comes to r = 0.99954 and efficiency 1.009, yellow to r = 0.99957 and 0.968.
    ''' </summary>
    <Theory>
    <InlineData("CorrCoeffMin", 0.99955, "B", "K", "R2FailureMessageEng")>
    <InlineData("EffMin", 1.0, "K", "B", "EfLowFailureMessageEng")>
    <InlineData("EffMax", 1.0, "B", "K", "EfHighFailureMessageEng")>
    Public Sub FailedCalibrationCheckMarksItsGroupAndFailsTheRun(setting As String, value As Double, failing As String, passing As String, message As String)
        ' Each row sets a limit between the two channels' values, so exactly one group fails:
        ' CorrCoeffMin 0.99955 fails green only, EffMin 1.0 fails yellow only, and EffMax 1.0
        ' fails green only.
        Dim context As CalculationContext = ValidRun()
        ' This overrides NewRun's 0.98, 0.9 or 1.1 for this run only.
        context.SerieValues(setting) = value

        Dim result As ResultContext = Calculate(context)

        Assert.Equal(E_RunStatus.Failure, result.RunStatus)
        ' The run-level message is the singular CalibratorFailureMessage, unlike the plural one a
        ' calibrator without a Ct gives.
        Assert.Equal("CalibratorFailureMessageEng", result.ErrorMessage1)
        For level As Integer = 1 To 3
            ' Joining the group letter and the level gives the keys B1 to B3 or K1 to K3. Every
            ' repeat in the failing group carries that check's own message, while the other group
            ' keeps the OK message.
            For Each repeat As EndResult In result.ReagentResults(failing & level)
                Assert.True(repeat.TestResults("ResCopies").IsError)
                Assert.Equal(message, repeat.TestResults("ResCopies").ErrorMessage1)
            Next
            For Each repeat As EndResult In result.ReagentResults(passing & level)
                Assert.Equal("CalibratorOKMessageEng", repeat.TestResults("ResCopies").ErrorMessage1)
            Next
        Next
    End Sub

    <Fact>
    Public Sub CalibratorWithoutCtFailsTheRunAndLeavesSamplesAndControlsUnjudged()
        Dim context As CalculationContext = ValidRun()
        ' This adds a fourth B3 repeat with no Ct in either channel, so it lands at index 3 after
        ' ValidRun's three.
        AddMeasure(context, "B3", NoCt, NoCt)
        AddSample(context, "Plasma_1", 26.8, 25.7)

        Dim result As ResultContext = Calculate(context)

        Assert.Equal(E_RunStatus.Failure, result.RunStatus)
        Assert.Equal("CalibratorsFailureMessageEng", result.ErrorMessage1)
        Assert.Equal("CalibratorsFailureMessageRus", result.ErrorMessage2)
        Assert.Equal("CalibratorFailureMessageEng", result.ReagentResults("B3")(3).TestResults("ResCopies").ErrorMessage1)
        ' Without a valid calibration no sample or control gets a verdict, and a sample gets no result.
        Dim sample As DigitalTestResult = result.SamplesResults(0).TestResults("ResCopies")
        ' A missing result is expected as NaN, and Assert.Equal can match it because
        ' Double.NaN.Equals(Double.NaN) is true.
        Assert.Equal(Double.NaN, sample.Result)
        Assert.False(sample.IsError)
        Assert.Null(sample.ErrorMessage1)
        For Each control As String In {"Bminus", "Kminus", "PC1", "PC2"}
            ' Index 0 is each control from ValidRun. That control passes in a valid run, but here
            ' it is expected to get no message at all.
            Assert.Null(result.ReagentResults(control)(0).TestResults("ResCopies").ErrorMessage1)
        Next
    End Sub

    ''' <summary>
    ''' Green 26.8 gives 10^4 internal-control copies and L = 10^(x - 4) * CoeffB 2 * A, where the
    ''' yellow Ct is 41 - 3.4 * x and A and the range follow the biomaterial.
    ''' </summary>
    <Theory>
    <InlineData("Plasma_0_2", 26.8, 28.76, E_DigitalResultPrefix.None, 199, 100, Nothing)>
    <InlineData("Plasma_0_2", 26.8, 25.7, E_DigitalResultPrefix.Больше, 1000, 500, Nothing)>
    <InlineData("Plasma_1", 26.8, 30.8, E_DigitalResultPrefix.Меньше, 40, 20, Nothing)>
    <InlineData("Plasma", 26.8, 34.2, E_DigitalResultPrefix.Меньше, 60, 30, Nothing)>
    <InlineData("Plasma_1", 38, 25.7, E_DigitalResultPrefix.None, Double.NaN, Double.NaN, "VKOReorderCommentEng")>
    Public Sub SampleResultFollowsBiomaterialRangeAndInternalControl(biomaterial As String, green As Double, yellow As Double,
                                                                    prefix As E_DigitalResultPrefix, copies As Double, iu As Double,
                                                                    message As String)
        ' Plasma_0_2: 199 lies inside (LinMin0_2ME 50, LinMax0_2ME 500); 1581 above it gives the
        ' limit, with copies 500 * LMECoeff 2. Plasma_1: 10 below LinMin1ME 20. Other: 2 below
        ' LinMin0_1ME 30. Green 38 gives 4 internal-control copies, below C_VKOmax 100.
        Dim context As CalculationContext = ValidRun()
        ' ValidRun holds no samples, so this one becomes SamplesResults(0).
        AddSample(context, biomaterial, green, yellow)

        Dim sample As EndResult = Calculate(context).SamplesResults(0)

        ' Both results are expected to carry the same prefix.
        Assert.Equal(prefix, sample.TestResults("ResCopies").Prefix)
        Assert.Equal(prefix, sample.TestResults("ResME").Prefix)
        ' Outside the range both results are clamped: ResME becomes the limit crossed and
        ' ResCopies that limit times LMECoeff 2, giving 20 and 40 for Plasma_1 and 30 and 60 for
        ' Plasma.
        Assert.Equal(copies, sample.TestResults("ResCopies").Result)
        Assert.Equal(iu, sample.TestResults("ResME").Result)
        ' Only the internal-control row is an error; a result clamped at a range limit carries a
        ' prefix but no error.
        Assert.Equal(message IsNot Nothing, sample.TestResults("ResCopies").IsError)
        Assert.Equal(message, sample.TestResults("ResCopies").ErrorMessage1)
    End Sub

    <Fact>
    Public Sub KminusWithOnlyTheInternalControlPassesWithTheListing()
        Dim context As CalculationContext = ValidRun()
        ' Green 30 gives K- an internal-control Ct and yellow none. ValidRun's clean K- is index
        ' 0, so this measure is index 1.
        AddMeasure(context, "Kminus", 30, NoCt)

        Dim kminus As DigitalTestResult = Calculate(context).ReagentResults("Kminus")(1).TestResults("ResCopies")

        Assert.False(kminus.IsError)
        ' The suffix is the Green channel's ChannelBinding1 or ChannelBinding2 followed by
        ' FailurePos "+".
        Assert.Equal("ControlOKMessageEng (IC+)", kminus.ErrorMessage1)
        Assert.Equal("ControlOKMessageRus (ВК+)", kminus.ErrorMessage2)
    End Sub

    <Fact>
    Public Sub KminusIsOptional()
        Dim context As CalculationContext = ValidRun()
        ' AddMeasure fills the source, processed and filtered values alike, so K- must be removed
        ' from all three.
        For Each values As MeasuredValues In {context.SourceMeasuredValues, context.ProcessedMeasuredValues, context.FilteredMeasuredValues}
            values.ReagentValues.Remove("Kminus")
        Next

        Dim result As ResultContext = Calculate(context)

        Assert.Equal(E_RunStatus.Success, result.RunStatus)
        ' Without K- measurements no Kminus entry is expected in the results, and the run still
        ' succeeds.
        Assert.False(result.ReagentResults.ContainsKey("Kminus"))
    End Sub

End Class
