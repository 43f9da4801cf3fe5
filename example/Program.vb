Imports System.Globalization
Imports System.IO
Imports CalculationLib
Imports CalculationLib.GraphComponents

''' <summary>
''' An example host: does the PCR analysis program's part for one run file. It builds the
''' CalculationContext, hands it to the plug-in through ICalculator and prints the ResultContext.
''' </summary>
Module Program

    Function Main(args As String()) As Integer
        If args.Length <> 1 Then
            Console.Error.WriteLine("usage: dotnet run --project example -- RUNFILE")
            Return 2
        End If
        ' Set before ReadRun so that Double.TryParse and Double.Parse read numbers with a '.'
        ' decimal point, and printed numbers look the same on every machine.
        CultureInfo.CurrentCulture = CultureInfo.InvariantCulture
        Dim plugin As ICalculator = New Calculator.Calculator
        Print(plugin.Calculate(ReadRun(args(0))))
        Return 0
    End Function

    ''' <summary>
    ''' One item a line, fields split by spaces or tabs; blank lines and lines starting with #
    ''' are skipped. See README.md for the items.
    ''' </summary>
    Function ReadRun(path As String) As CalculationContext
        Dim context As New CalculationContext
        ' Only one mix, "Mix1", is ever created. Every channel line lands in it, and AddMeasure
        ' and Print also use only this key.
        context.ChannelsInfo("Mix1") = New Dictionary(Of String, ChannelInfo)
        For Each line As String In File.ReadAllLines(path)
            ' With Nothing as the separator array, Split breaks on any whitespace.
            ' RemoveEmptyEntries drops runs of separators, so a blank or all-space line yields
            ' zero fields.
            Dim fields As String() = line.Split(CType(Nothing, Char()), StringSplitOptions.RemoveEmptyEntries)
            If fields.Length = 0 OrElse fields(0).StartsWith("#") Then Continue For
            ' Fields are indexed without a length check, so a line with too few fields throws
            ' IndexOutOfRangeException.
            Select Case fields(0)
                Case "serie"
                    ' The value is the rest of the line, so a message keeps its spaces.
                    Dim value As String = line.Trim().Split(CType(Nothing, Char()), 3, StringSplitOptions.RemoveEmptyEntries)(2).Trim()
                    Dim number As Double
                    ' A value that parses as a Double is stored as a number, and anything else is
                    ' stored as text. A key that appears again overwrites the earlier value.
                    If Double.TryParse(value, number) Then
                        context.SerieValues(fields(1)) = number
                    Else
                        context.SerieValues(fields(1)) = value
                    End If
                Case "channel"
                    ' Boolean.Parse accepts True or False in any letter case and throws on other
                    ' text. A repeated channel name replaces the earlier entry.
                    context.ChannelsInfo("Mix1")(fields(1)) = New ChannelInfo With {
                        .Name = fields(1), .IsVko = Boolean.Parse(fields(2)),
                        .ChannelBinding1 = Binding(fields(3)), .ChannelBinding2 = Binding(fields(4))}
                Case "sample"
                    ' A sample line gives the biomaterial, then the green Ct, then the yellow Ct.
                    AddMeasure(context, Nothing, fields(1), fields(2), fields(3))
                ' Repeats of one reagent are appended in file order. Print later numbers them #1,
                ' #2 and so on in that same order.
                Case "K1", "K2", "K3", "B1", "B2", "B3", "Bminus", "Kminus", "PC1", "PC2"
                    AddMeasure(context, fields(0), Nothing, fields(1), fields(2))
                Case Else
                    ' One unrecognised line aborts the whole read, and nothing is passed to the
                    ' plug-in.
                    Throw New InvalidDataException("Unknown line in the run file: " & line)
            End Select
        Next
        Return context
    End Function

    Function Binding(field As String) As String
        ' A "-" field stands for an empty binding string.
        Return If(field = "-", "", field)
    End Function

    ''' <summary>A Ct of "-" means the channel gave no Ct.</summary>
    Function Ct(field As String) As Double
        ' Any field other than "-" must parse as a number, or Double.Parse throws FormatException.
        Return If(field = "-", Double.PositiveInfinity, Double.Parse(field))
    End Function

    ''' <summary>
    ''' Adds one measurement to the source, processed and filtered values alike: to the reagent's
    ''' list, or to the samples when reagent is Nothing.
    ''' </summary>
    Sub AddMeasure(context As CalculationContext, reagent As String, biomaterial As String, green As String, yellow As String)
        ' Each pass builds new point, channel and measure objects, so the source, processed and
        ' filtered lists never share an instance.
        For Each values As MeasuredValues In {context.SourceMeasuredValues, context.ProcessedMeasuredValues, context.FilteredMeasuredValues}
            Dim point As New PointContext
            point.Channels("Green") = New ChannelContext
            point.Channels("Green").Values("Ct") = Ct(green)
            point.Channels("Yellow") = New ChannelContext
            point.Channels("Yellow").Values("Ct") = Ct(yellow)
            Dim measure As New MeasureContext With {.Biomaterial = biomaterial}
            measure.Points("Mix1") = point
            If reagent Is Nothing Then
                values.Samples.Add(measure)
            Else
                ' The list is created the first time a reagent name is seen.
                If Not values.ReagentValues.ContainsKey(reagent) Then
                    values.ReagentValues(reagent) = New List(Of MeasureContext)
                End If
                values.ReagentValues(reagent).Add(measure)
            End If
        Next
    End Sub

    Sub Print(result As ResultContext)
        ' The output order is the run status, then reagent results, then sample results, then the
        ' Mix1 channel parameters, then the graphs.
        Console.WriteLine("Run: {0} | {1} | {2}", result.RunStatus, result.ErrorMessage1, result.ErrorMessage2)
        For Each reagent As KeyValuePair(Of String, List(Of EndResult)) In result.ReagentResults
            For i As Integer = 0 To reagent.Value.Count - 1
                PrintResult(reagent.Key & " #" & (i + 1), reagent.Value(i))
            Next
        Next
        For i As Integer = 0 To result.SamplesResults.Count - 1
            PrintResult("Sample #" & (i + 1), result.SamplesResults(i))
        Next
        ' This expects the result to contain "Mix1"; if it does not, the indexer throws
        ' KeyNotFoundException.
        For Each channel As KeyValuePair(Of String, AdditionalResultForChannel) In result.AdditionalMixResults("Mix1").ChannelResults
            Dim values As Dictionary(Of String, Double) = channel.Value.Results
            Console.WriteLine("Mix1 {0}: CorrCoeff {1} | B {2} | K {3} | Efficiency {4}", channel.Key,
                              Number(values, "CorrCoeff"), Number(values, "B"), Number(values, "K"), Number(values, "Efficiency"))
        Next
        For Each graph As KeyValuePair(Of String, GraphContext) In result.Graphs
            ' Every graph must hold both the "CalibrationLine" and the "CalibrationPoints"
            ' components.
            Dim line As GraphLine = graph.Value.Components("CalibrationLine")
            Dim points As GraphPoints = graph.Value.Components("CalibrationPoints")
            Console.WriteLine("{0}: line K {1} B {2} | {3} points", graph.Key, line.K, line.B, points.Points.Count)
        Next
    End Sub

    Sub PrintResult(name As String, result As EndResult)
        Dim copies As DigitalTestResult = Nothing
        ' TryGetValue leaves copies as Nothing when the test is missing, so the verdict keeps its
        ' "absent" text.
        result.TestResults.TryGetValue("ResCopies", copies)
        Dim verdict As String = "absent | absent | absent"
        If copies IsNot Nothing Then
            verdict = String.Format("{0} | {1} | {2}", copies.IsError, copies.ErrorMessage1, copies.ErrorMessage2)
        End If
        ' Both the "Green" and the "Yellow" channel results must exist for every result.
        Dim channels As Dictionary(Of String, AdditionalResultForChannel) = result.AdditionalMixResults("Mix1").ChannelResults
        Console.WriteLine("{0}: copies {1} | IU {2} | error {3} | cDNA_HCV {4} | cDNA_IC {5} | Ct Green {6} Yellow {7}",
                          name, Digital(result, "ResCopies"), Digital(result, "ResME"), verdict,
                          Number(result.AdditionalResults, "cDNA_HCV"), Number(result.AdditionalResults, "cDNA_IC"),
                          Number(channels("Green").Results, "Ct"), Number(channels("Yellow").Results, "Ct"))
    End Sub

    Function Digital(result As EndResult, key As String) As String
        ' A missing test prints "absent". Otherwise the output is the prefix text, a space and the
        ' value.
        If Not result.TestResults.ContainsKey(key) Then Return "absent"
        Return result.TestResults(key).Prefix.ToString() & " " & result.TestResults(key).Result
    End Function

    Function Number(values As Dictionary(Of String, Double), key As String) As String
        ' A missing key prints "absent" instead of throwing. Numbers use the invariant culture set
        ' in Main.
        Return If(values.ContainsKey(key), values(key).ToString(), "absent")
    End Function

End Module
