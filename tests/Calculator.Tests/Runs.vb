Imports CalculationLib

''' <summary>
''' Builds a CalculationContext the way the host does: settings, the Mix1 channel descriptions,
''' and every measurement in the source, processed and filtered values alike.
''' </summary>
Public Module Runs
    Public Const NoCt As Double = Double.PositiveInfinity

    ''' <summary>
    ''' Settings and channels only. Calibrators sit at log10 3, 4 and 5. Message settings carry
    ''' their own key as text, so a result names the message it got.
    ''' </summary>
    Public Function NewRun() As CalculationContext
        Dim context As New CalculationContext
        For Each key As String In {"NoDataErrorMessage", "CalibratorsFailureMessage", "CalibratorFailureMessage",
                                   "CalibratorOKMessage", "ControlOKMessage", "ContaminationMessage",
                                   "R2FailureMessage", "EfLowFailureMessage", "EfHighFailureMessage",
                                   "SampleReorderComment", "VKOReorderComment", "BminusVKOComment"}
            context.SerieValues(key & "Eng") = key & "Eng"
            context.SerieValues(key & "Rus") = key & "Rus"
        Next
        Dim numbers As New Dictionary(Of String, Object) From {
            {"C_B1", 1000.0}, {"C_B2", 10000.0}, {"C_B3", 100000.0},
            {"C_K1", 1000.0}, {"C_K2", 10000.0}, {"C_K3", 100000.0},
            {"CorrCoeffMin", 0.98}, {"EffMin", 0.9}, {"EffMax", 1.1}, {"C_VKOmax", 100.0},
            {"CoeffB", 2.0}, {"CoeffA_1", 50.0}, {"CoeffA_0_2", 250.0}, {"CoeffA_0_1", 100.0},
            {"LCopyCoeff", 0.5}, {"LMECoeff", 2.0},
            {"LinMin1ME", 20.0}, {"LinMax1ME", 100000.0}, {"LinMin0_2ME", 50.0}, {"LinMax0_2ME", 500.0},
            {"LinMin0_1ME", 30.0}, {"LinMax0_1ME", 100000.0},
            {"PC1min", 10.0}, {"PC1max", 1000.0}, {"PC2min", 1000.0}, {"PC2max", 100000.0}}
        For Each setting In numbers
            context.SerieValues(setting.Key) = setting.Value
        Next
        context.SerieValues("FailurePos") = "+"
        context.SerieValues("FailureNeg") = "-"
        context.ChannelsInfo("Mix1") = New Dictionary(Of String, ChannelInfo) From {
            {"Green", New ChannelInfo With {.Name = "Green", .IsVko = True, .ChannelBinding1 = "IC", .ChannelBinding2 = "ВК"}},
            {"Yellow", New ChannelInfo With {.Name = "Yellow", .ChannelBinding1 = "HCV", .ChannelBinding2 = "ВГС"}}}
        Return context
    End Function

    ''' <summary>
    ''' A valid run. Each calibrator's three repeats lie 0.1 below, on and 0.1 above the line:
    ''' B1-B3 in green on Ct = 40 - 3.3 * log10(C), K1-K3 in yellow on Ct = 41 - 3.4 * log10(C).
    ''' B- and K- are clean, PC1 comes to 63 copies and PC2 to 2000. No samples.
    ''' </summary>
    Public Function ValidRun() As CalculationContext
        Dim context As CalculationContext = NewRun()
        For level As Integer = 1 To 3
            For Each offset As Double In {-0.1, 0.0, 0.1}
                AddMeasure(context, "B" & level, 40 - 3.3 * (2 + level) + offset, NoCt)
                AddMeasure(context, "K" & level, NoCt, 41 - 3.4 * (2 + level) + offset)
            Next
        Next
        AddMeasure(context, "Bminus", 26.8, NoCt)
        AddMeasure(context, "Kminus", NoCt, NoCt)
        AddMeasure(context, "PC1", 26.8, 29.1)
        AddMeasure(context, "PC2", 26.8, 24.0)
        Return context
    End Function

    Public Function Measure(green As Double, yellow As Double) As MeasureContext
        Dim point As New PointContext
        point.Channels("Green") = New ChannelContext
        point.Channels("Green").Values("Ct") = green
        point.Channels("Yellow") = New ChannelContext
        point.Channels("Yellow").Values("Ct") = yellow
        Dim result As New MeasureContext
        result.Points("Mix1") = point
        Return result
    End Function

    Public Sub AddMeasure(context As CalculationContext, reagent As String, green As Double, yellow As Double)
        For Each values As MeasuredValues In {context.SourceMeasuredValues, context.ProcessedMeasuredValues, context.FilteredMeasuredValues}
            If Not values.ReagentValues.ContainsKey(reagent) Then
                values.ReagentValues(reagent) = New List(Of MeasureContext)
            End If
            values.ReagentValues(reagent).Add(Measure(green, yellow))
        Next
    End Sub

    Public Sub AddSample(context As CalculationContext, biomaterial As String, green As Double, yellow As Double)
        For Each values As MeasuredValues In {context.SourceMeasuredValues, context.ProcessedMeasuredValues, context.FilteredMeasuredValues}
            Dim sample As MeasureContext = Measure(green, yellow)
            sample.Biomaterial = biomaterial
            values.Samples.Add(sample)
        Next
    End Sub

    Public Function Calculate(context As CalculationContext) As ResultContext
        Dim plugin As ICalculator = New Calculator.Calculator
        Return plugin.Calculate(context)
    End Function
End Module
