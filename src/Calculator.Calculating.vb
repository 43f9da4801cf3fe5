' Computes one series' results from filtered Ct measurements. A run with no Ct data is rejected
' first. Otherwise one Ct-versus-log10-concentration regression is fitted from the B calibrators
' on the green channel and one from the K calibrators on the yellow channel, and both are
' validated. Each control (K-, B-, PC1, PC2) and each sample is then evaluated against them.
' ExecuteCalculate drives this flow, and the per-item methods build on CalculateEndResultBase,
' which turns Ct into concentration with CalculateC. A failure flag passed ByRef through
' AddCalibrator and AddCalibrationPoint, together with the combined regression-validity flag,
' decides whether any concentrations are computed, and error state and messages always go to both
' ResCopies and ResME.
Imports CalculationLib

Partial Public Class Calculator

#Region "Debug functions"
    ''' <summary>
    ''' Say has an empty body, so every trace call in this class produces no output, although the
    ''' strings passed to it are still concatenated before each call.
    ''' </summary>
    Public Sub Say(ByVal s As String)
    End Sub
#End Region
#Region "Calculating functions"

    ''' <summary>
    ''' Производит расчет серии, возвращает результаты
    ''' </summary>
    ''' <param name="SerieValues">Входные параметры расчета серии</param>
    ''' <param name="SrcRunResults">Исходные данные серии </param>
    ''' <param name="ProcessedRunResults">Промежуточные данные серии</param>
    ''' <param name="FilteredRunResults">Отфильтрованные данные серии</param>
    ''' <returns>Результаты расчета серии</returns>
    ''' <remarks></remarks>
    Public Function ExecuteCalculate(ByVal SerieValues As SerieData, _
                        ByVal SrcRunResults As RunResultsData, _
                        ByVal ProcessedRunResults As RunResultsData, _
                        ByVal FilteredRunResults As RunResultsData) As EndResultsData

        ' Set to True as soon as any reagent group or sample gives a True result from
        ' CheckCtForNotNull. The Or chain means one True is enough, and later False results never
        ' clear it.
        Dim HasData As Boolean


        Dim endResults As New EndResultsData()
        ' The run starts as Success and is only downgraded here or in CheckCalibratorsRegression.
        ' RunComment1 and RunComment2 are written only on failure paths.
        endResults.RunStatus = E_RunStatus.Success

        'Проверяем, есть ли данные,если нет то ошибка
        HasData = False

        Say("Проверяем, запонены ли значения Ct")
        ' The reagent groups are checked one after another. Kminus is the only group guarded
        ' against Nothing before the call; B1 through PC2 are passed unconditionally.
        HasData = HasData Or CheckCtForNotNull(FilteredRunResults.Reagents.B1)
        HasData = HasData Or CheckCtForNotNull(FilteredRunResults.Reagents.B2)
        HasData = HasData Or CheckCtForNotNull(FilteredRunResults.Reagents.B3)
        HasData = HasData Or CheckCtForNotNull(FilteredRunResults.Reagents.K1)
        HasData = HasData Or CheckCtForNotNull(FilteredRunResults.Reagents.K2)
        HasData = HasData Or CheckCtForNotNull(FilteredRunResults.Reagents.K3)
        HasData = HasData Or CheckCtForNotNull(FilteredRunResults.Reagents.Bminus)
        HasData = HasData Or CheckCtForNotNull(FilteredRunResults.Reagents.PC1)
        HasData = HasData Or CheckCtForNotNull(FilteredRunResults.Reagents.PC2)
        ' When Kminus is Nothing, it neither contributes to HasData nor gets a result array
        ' further down.
        If (FilteredRunResults.Reagents.Kminus IsNot Nothing) Then
            HasData = HasData Or CheckCtForNotNull(FilteredRunResults.Reagents.Kminus)
        End If
        ' i is reused below as the loop index of every result loop and as the item index passed
        ' for tracing.
        Dim i As Integer = 0
        ' The loop stops as soon as HasData is True, so samples are scanned only up to the first
        ' one that reports data. With an empty Samples array the body never runs.
        While i < FilteredRunResults.Samples.Length And Not HasData
            HasData = HasData Or CheckCtForNotNull(FilteredRunResults.Samples(i))
            i += 1
        End While

        ' With no data anywhere, the run fails at once with the series' no-data messages, and no
        ' regression, control or sample results are produced.
        If Not HasData Then
            Say("--Err: NoDataErrorMessageEng")
            endResults.RunStatus = E_RunStatus.Failure
            endResults.RunComment1 = SerieValues.NoDataErrorMessageEng
            endResults.RunComment2 = SerieValues.NoDataErrorMessageRus
            Return endResults
        End If

        ' These are two independent fits. B_LineReg collects B-calibrator points from the green
        ' channel, and K_LineReg collects K-calibrator points from the yellow channel (see
        ' AddCalibrator).
        Dim B_LineReg As New NumericalMethods.Approximation.LinearRegression
        Dim K_LineReg As New NumericalMethods.Approximation.LinearRegression
        ' Shared by all six AddCalibrator calls and set by AddCalibrationPoint when any calibrator
        ' repeat has an infinite Ct. It is never reset, so every later repeat is also marked
        ' failed. Example: if the first B2 repeat has an infinite Ct, the B1 repeats keep the OK
        ' message, while every B2, B3, K1, K2 and K3 repeat gets the calibrator failure message.
        Dim failureRegression As Boolean = False
        Say("Калибраторы и построение регрессий")
        AddCalibrator("B", FilteredRunResults.Reagents.B1, SerieValues.C_B1, endResults.Reagents.B1, B_LineReg, _
                      endResults, failureRegression, SerieValues)
        AddCalibrator("B", FilteredRunResults.Reagents.B2, SerieValues.C_B2, endResults.Reagents.B2, B_LineReg, _
                      endResults, failureRegression, SerieValues)
        AddCalibrator("B", FilteredRunResults.Reagents.B3, SerieValues.C_B3, endResults.Reagents.B3, B_LineReg, _
                      endResults, failureRegression, SerieValues)

        AddCalibrator("K", FilteredRunResults.Reagents.K1, SerieValues.C_K1, endResults.Reagents.K1, K_LineReg, _
                      endResults, failureRegression, SerieValues)
        AddCalibrator("K", FilteredRunResults.Reagents.K2, SerieValues.C_K2, endResults.Reagents.K2, K_LineReg, _
                      endResults, failureRegression, SerieValues)
        AddCalibrator("K", FilteredRunResults.Reagents.K3, SerieValues.C_K3, endResults.Reagents.K3, K_LineReg, _
                      endResults, failureRegression, SerieValues)
        ' A calibrator failure does not return early. Controls and samples still get result
        ' records with their Ct values, and failureRegression makes both GetRegressionParams calls
        ' below return False.
        If (failureRegression) Then
            Say("--Err: CalibratorsFailureMessageEng kFailure")
            endResults.RunStatus = E_RunStatus.Failure
            endResults.RunComment1 = SerieValues.CalibratorsFailureMessageEng
            endResults.RunComment2 = SerieValues.CalibratorsFailureMessageRus
        End If

        Say("Проверка параметров регрессий")
        ' Ends up True only when both the B (green) and K (yellow) regressions pass. Because And
        ' does not short-circuit, the K call always runs and fills its calibration line even after
        ' a failed B check. Every control and sample calculation below uses this flag.
        Dim RegParamsIsRight As Boolean
        'Проверка GREEN
        RegParamsIsRight = GetRegressionParams("B", failureRegression, B_LineReg, SerieValues, _
                                               endResults, endResults.Graphs.GreenCalibration.CalibrationLine, _
                                               endResults.AdditionalResults.Mixes.Mix1.Channels.Green)


        ' В зеленом была ошибка или в желтом была ошибка
        RegParamsIsRight = GetRegressionParams("K", failureRegression, K_LineReg, SerieValues, _
                           endResults, endResults.Graphs.YellowCalibration.CalibrationLine, _
                           endResults.AdditionalResults.Mixes.Mix1.Channels.Yellow) And RegParamsIsRight

        ' K- results are produced only when K- measurements were supplied. Each repeat is
        ' evaluated on its own.
        If (FilteredRunResults.Reagents.Kminus IsNot Nothing) Then
            ReDim endResults.Reagents.Kminus(FilteredRunResults.Reagents.Kminus.Length - 1)
            For i = 0 To FilteredRunResults.Reagents.Kminus.Length - 1

                endResults.Reagents.Kminus(i) = Me.CalculateKminus(FilteredRunResults.Reagents.Kminus(i), B_LineReg, K_LineReg, _
                                                                   RegParamsIsRight, SerieValues, i)

            Next
        End If

        ' Bminus, PC1, PC2 and Samples are sized straight from the filtered input arrays, giving
        ' one result per measurement in the same order.
        ReDim endResults.Reagents.Bminus(FilteredRunResults.Reagents.Bminus.Length - 1)
        For i = 0 To FilteredRunResults.Reagents.Bminus.Length - 1
            endResults.Reagents.Bminus(i) = Me.CalculateBminus(FilteredRunResults.Reagents.Bminus(i), B_LineReg, K_LineReg, _
                                                               RegParamsIsRight, SerieValues, i)

        Next

        ' Both positive controls go through CalculatePC and differ only in the acceptance range
        ' passed: PC1min/PC1max here and PC2min/PC2max below.
        ReDim endResults.Reagents.PC1(FilteredRunResults.Reagents.PC1.Length - 1)
        For i = 0 To FilteredRunResults.Reagents.PC1.Length - 1

            endResults.Reagents.PC1(i) = Me.CalculatePC(FilteredRunResults.Reagents.PC1(i), B_LineReg, K_LineReg, _
                                                        RegParamsIsRight, SerieValues, SerieValues.PC1min, SerieValues.PC1max, i)
        Next

        ReDim endResults.Reagents.PC2(FilteredRunResults.Reagents.PC2.Length - 1)
        For i = 0 To FilteredRunResults.Reagents.PC2.Length - 1

            endResults.Reagents.PC2(i) = Me.CalculatePC(FilteredRunResults.Reagents.PC2(i), B_LineReg, K_LineReg, _
                                                               RegParamsIsRight, SerieValues, SerieValues.PC2min, SerieValues.PC2max, i)
        Next


        'Samples
        ReDim endResults.Samples(FilteredRunResults.Samples.Length - 1)
        ' Each sample gets its own biomaterial-dependent calculation in CalculateSampleResult, and
        ' a sample outcome never changes RunStatus.
        For i = 0 To FilteredRunResults.Samples.Length - 1

            endResults.Samples(i) = Me.CalculateSampleResult(FilteredRunResults.Samples(i), B_LineReg, K_LineReg, _
                                                             RegParamsIsRight, SerieValues, i)

        Next

        Say("*****EOF*******")
        ' Returned as Success unless the no-data, calibrator or regression checks set Failure.
        Return endResults

    End Function

    ''' <summary>
    ''' Производит базовый расчет точки
    ''' </summary>
    ''' <param name="measureData">Данные измерения</param>
    ''' <param name="greenLR">Регрессия для зеленого канала</param>
    ''' <param name="yellowLR">Регрессия для желтого канала</param>
    ''' <param name="isRegressionsRight">Верны ли параметры регрессии</param>
    ''' <param name="serieValues">Параметры расчета серии</param>
    ''' <param name="C_Green">Выходной параметр: концентрация ДНК для зеленого канала</param>
    ''' <param name="C_Yellow">Выходной параметр: концентрация ДНК для желтого канала</param>
    ''' <returns>Результат расчета точки</returns>
    ''' <remarks></remarks>
    Public Function CalculateEndResultBase(ByVal measureData As MeasureData, _
                              ByVal greenLR As NumericalMethods.Approximation.LinearRegression, _
                              ByVal yellowLR As NumericalMethods.Approximation.LinearRegression, _
                              ByVal isRegressionsRight As Boolean, _
                              ByVal serieValues As SerieData, _
                              ByRef C_Green As Double, _
                              ByRef C_Yellow As Double) As EndResultData

        ' Common first step for every control and sample: a fresh result gets all measured Ct
        ' values and NaN placeholders before any concentration is known.
        Dim endResult As New EndResultData

        FillCt(measureData, endResult)
        FillResultsWithEmptyValues(endResult)
        FillAdditionalResultsWithEmptyValues(endResult)

        ' Without valid regressions, the ByRef concentrations are left untouched, so callers see
        ' what their own variables held, which is 0 for the freshly declared locals used in this
        ' class.
        If (isRegressionsRight) Then
            C_Green = 0
            C_Yellow = 0
            ' Concentrations come only from the Mix1 Green and Yellow Ct values, each through its
            ' own regression. Rounded values are stored as cDNA_IC and cDNA_HCV, and the unrounded
            ' ones go back to the caller. Math.Round uses banker's rounding, so 2.5 becomes 2.
            C_Green = CalculateC(measureData.Mix1.Green.Ct, greenLR)
            C_Yellow = CalculateC(measureData.Mix1.Yellow.Ct, yellowLR)
            endResult.AdditionalResults.cDNA_IC = Math.Round(C_Green)
            endResult.AdditionalResults.cDNA_HCV = Math.Round(C_Yellow)
            Say("C_Green/cDNA_IC:" & endResult.AdditionalResults.cDNA_IC)
            Say("C_Yellow/cDNA_HCV:" & endResult.AdditionalResults.cDNA_HCV)
        End If

        Return endResult
    End Function

    ''' <summary>
    ''' Производит расчет К- для измерения
    ''' </summary>
    ''' <param name="measureData">Данные измерения</param>
    ''' <param name="greenLR">Регрессия для зеленого канала</param>
    ''' <param name="yellowLR">Регрессия для желтого канала</param>
    ''' <param name="isRegressionsRight">Верны ли параметры регрессии</param>
    ''' <param name="serieValues">Параметры расчета серии</param>
    ''' <param name="ix">индекс измерения для К- в массиве</param>
    ''' <returns>Результаты расчета точки</returns>
    ''' <remarks></remarks>
    Public Function CalculateKminus(ByVal measureData As MeasureData, _
                              ByVal greenLR As NumericalMethods.Approximation.LinearRegression, _
                              ByVal yellowLR As NumericalMethods.Approximation.LinearRegression, _
                              ByVal isRegressionsRight As Boolean, _
                              ByVal serieValues As SerieData, _
                              ByVal ix As Integer) As EndResultData
        ' The channel check below runs only with valid regressions. Otherwise the result holds
        ' only Ct values and NaN placeholders, with no message.
        Say("[К-] " & ix)
        Dim C_Green As Double
        Dim C_Yellow As Double
        Dim endResult As EndResultData = Me.CalculateEndResultBase(measureData, _
                                                            greenLR, _
                                                            yellowLR, _
                                                            isRegressionsRight, _
                                                            serieValues, _
                                                            C_Green, _
                                                            C_Yellow)

        If isRegressionsRight Then
            Dim IsError As Boolean = False
            Dim IsOKVko As Boolean = False
            ' Both lists start with "(" so AppendChannelBinding can recognise an empty list by its
            ' length of 1, and the closing ")" comes from the String.Format patterns below.
            ' badChannels gathers ChannelBinding1 and badChannels2 gathers ChannelBinding2 of the
            ' same channels.
            Dim badChannels As New Text.StringBuilder("(")
            Dim badChannels2 As New Text.StringBuilder("(")
            Dim AddErr As Boolean

            ' Every channel of every point is scanned, skipping Nothing entries. Only channels
            ' whose Ct is below infinity can be listed.
            For Each pd As PointData In measureData.All.Values
                If pd IsNot Nothing Then
                    For Each cd As ChannelData In pd.All.Values
                        If cd IsNot Nothing Then

                            AddErr = False
                            Say(cd.Info.Name & ":" & cd.Ct & "-" & cd.Info.TestDetecting)
                            If cd.Ct < Single.PositiveInfinity Then
                                ' A finite-Ct IsVko channel is listed without counting as an
                                ' error. A finite-Ct channel with a non-empty ChannelBinding1 sets
                                ' IsError. Channels that are neither are ignored and do not appear
                                ' in the list.
                                If cd.Info.IsVko Then
                                    Say("--Err: Vko")
                                    AddErr = True
                                    IsOKVko = True
                                ElseIf Not String.IsNullOrEmpty(cd.Info.ChannelBinding1) Then
                                    Say("--Err: Specific")
                                    AddErr = True
                                    IsError = True

                                End If
                            End If

                            If AddErr Then
                                AppendChannelBinding(badChannels, cd.Info.ChannelBinding1, serieValues.FailurePos)
                                AppendChannelBinding(badChannels2, cd.Info.ChannelBinding2, serieValues.FailurePos)
                            End If


                        End If
                    Next
                End If
            Next
            ' Contamination wins: IsError gives an error with the contamination message, IsOKVko
            ' alone gives the OK message plus the list, and otherwise the plain OK message is
            ' used. The list also contains IsVko channels. Example: listed bindings "A" and "B"
            ' give "<ContaminationMessageEng> (A<FailurePos>, B<FailurePos>)".
            If IsError Then
                Say("Msg:ContaminationMessageEng " & badChannels.ToString())
                SetResultErrorAndMessage(endResult, True, _
                                        String.Format("{0} {1})", serieValues.ContaminationMessageEng, badChannels.ToString()), _
                                        String.Format("{0} {1})", serieValues.ContaminationMessageRus, badChannels2.ToString()))
            ElseIf IsOKVko Then
                Say("Msg:ControlOKMessageEng " & badChannels.ToString())
                SetResultErrorAndMessage(endResult, False, _
                                        String.Format("{0} {1})", serieValues.ControlOKMessageEng, badChannels.ToString()), _
                                        String.Format("{0} {1})", serieValues.ControlOKMessageRus, badChannels2.ToString()))
            Else
                Say("Msg:OK")
                ' A K- with nothing listed gets the plain OK messages and is not an error.
                SetResultErrorAndMessage(endResult, False, serieValues.ControlOKMessageEng, serieValues.ControlOKMessageRus)

            End If
        End If

        Say("*************")

        Return endResult

    End Function

    ''' <summary>
    ''' Производит расчет B- для измерения
    ''' </summary>
    ''' <param name="measureData">Данные измерения</param>
    ''' <param name="greenLR">Регрессия для зеленого канала</param>
    ''' <param name="yellowLR">Регрессия для желтого канала</param>
    ''' <param name="isRegressionsRight">Верны ли параметры регрессии</param>
    ''' <param name="serieValues">Параметры расчета серии</param>
    ''' <param name="ix">индекс измерения для В- в массиве</param>
    ''' <returns>Результаты расчета точки</returns>
    ''' <remarks></remarks>
    Public Function CalculateBminus(ByVal measureData As MeasureData, _
                              ByVal greenLR As NumericalMethods.Approximation.LinearRegression, _
                              ByVal yellowLR As NumericalMethods.Approximation.LinearRegression, _
                              ByVal isRegressionsRight As Boolean, _
                              ByVal serieValues As SerieData, _
                              ByVal ix As Integer) As EndResultData

        Say("[B-] " & ix)
        Dim C_Green As Double
        Dim C_Yellow As Double
        ' B- uses the same base result as K-, and C_Green is needed below for judging IsVko
        ' channels.
        Dim endResult As EndResultData = Me.CalculateEndResultBase(measureData, _
                                                            greenLR, _
                                                            yellowLR, _
                                                            isRegressionsRight, _
                                                            serieValues, _
                                                            C_Green, _
                                                            C_Yellow)

        If isRegressionsRight Then
            Dim IsError As Boolean = False
            Dim IsOKVko As Boolean = False

            Dim badChannels As New Text.StringBuilder("(")
            Dim badChannels2 As New Text.StringBuilder("(")
            Dim AddErr As Boolean

            For Each pd As PointData In measureData.All.Values
                If pd IsNot Nothing Then
                    For Each cd As ChannelData In pd.All.Values
                        If cd IsNot Nothing Then

                            AddErr = False
                            Say(cd.Info.Name & ":" & cd.Ct & "-" & cd.Info.TestDetecting)
                            ' Unlike K-, an IsVko channel in B- is judged by the green
                            ' concentration rather than by its own Ct: it is listed when C_Green
                            ' is below C_VKOmax. C_Green does not depend on cd, so every IsVko
                            ' channel of this measurement gets the same outcome. An infinite green
                            ' Ct gives C_Green 0, which is listed whenever C_VKOmax is positive.
                            If cd.Info.IsVko Then 'В-ВКО

                                If C_Green < serieValues.C_VKOmax Then
                                    Say(C_Green & "<" & serieValues.C_VKOmax)
                                    Say("--Err: Vko")
                                    AddErr = True
                                    IsOKVko = True

                                End If
                            ElseIf Not String.IsNullOrEmpty(cd.Info.ChannelBinding1) Then 'not Vko in B-
                                ' Any other channel with a non-empty ChannelBinding1 and a finite
                                ' Ct sets IsError, as for K-.
                                If cd.Ct < Single.PositiveInfinity Then
                                    Say("--Err: Spec " & cd.Ct & " определено")
                                    AddErr = True
                                    IsError = True

                                End If
                            End If
                            'error
                            If AddErr Then
                                ' Listed IsVko channels get the FailureNeg suffix and the others
                                ' get FailurePos, so one list can mix both suffixes.
                                If cd.Info.IsVko Then
                                    AppendChannelBinding(badChannels, cd.Info.ChannelBinding1, serieValues.FailureNeg)
                                    AppendChannelBinding(badChannels2, cd.Info.ChannelBinding2, serieValues.FailureNeg)
                                Else
                                    AppendChannelBinding(badChannels, cd.Info.ChannelBinding1, serieValues.FailurePos)
                                    AppendChannelBinding(badChannels2, cd.Info.ChannelBinding2, serieValues.FailurePos)
                                End If

                            End If
                        End If
                    Next
                End If
            Next
            ' Precedence is the same as for K-: contamination first, then the IsVko finding, which
            ' here uses the B- comment without a channel list, then plain OK.
            If IsError Then
                Say("Msg:ControlOKMessageEng " & badChannels.ToString())
                SetResultErrorAndMessage(endResult, True, _
                                        String.Format("{0} {1})", serieValues.ContaminationMessageEng, badChannels.ToString()), _
                                        String.Format("{0} {1})", serieValues.ContaminationMessageRus, badChannels2.ToString()))
            ElseIf IsOKVko Then
                Say("Msg:BminusVKOCommentEng ")
                SetResultErrorAndMessage(endResult, False, _
                                            serieValues.BminusVKOCommentEng, _
                                            serieValues.BminusVKOCommentRus)
            Else
                Say("Msg:OK ")
                SetResultErrorAndMessage(endResult, False, serieValues.ControlOKMessageEng, serieValues.ControlOKMessageRus)

            End If
        End If
        Say("*************")

        Return endResult

    End Function

    ''' <summary>
    ''' Shared core for samples and positive controls. L is the yellow-to-green concentration ratio
    ''' scaled by CoeffB and the caller's coefficient A, and it is handed back through L so callers
    ''' can apply their own range checks.
    ''' </summary>
    Public Function CalculateEndResult(ByVal measureData As MeasureData, _
                              ByVal greenLR As NumericalMethods.Approximation.LinearRegression, _
                              ByVal yellowLR As NumericalMethods.Approximation.LinearRegression, _
                              ByVal isRegressionsRight As Boolean, _
                              ByVal serieValues As SerieData, _
                              ByVal A As Double, _
                              ByRef L As Double) As EndResultData

        Dim tempCGreen As Double
        Dim tempCYellow As Double
        Dim endResult As EndResultData = CalculateEndResultBase(measureData, greenLR, yellowLR, isRegressionsRight, serieValues, tempCGreen, tempCYellow)
        ' -1 means no L was computed, and callers test for it before their range checks. L stays
        ' -1 when regressions are invalid or the green concentration fails the check below.
        L = -1
        If isRegressionsRight Then
            ' A green concentration below C_VKOmax, or either concentration being NaN, marks the
            ' item as an error with the VKO reorder messages. NaN must be tested explicitly
            ' because every comparison with NaN is False.
            If tempCGreen < serieValues.C_VKOmax Or Double.IsNaN(tempCGreen) Or Double.IsNaN(tempCYellow) Then
                SetResultErrorAndMessage(endResult, True, serieValues.VKOReorderCommentEng, serieValues.VKOReorderCommentRus)
                Say("--Err:VKOReorderCommentEng C_Green < serieValues.C_VKOmax " & tempCGreen & "<" & serieValues.C_VKOmax)
            Else
                ' Example: C_Yellow 500, C_Green 1000, CoeffB 2 and A 3 give L = 500 / 1000 × 2 ×
                ' 3 = 3. ResCopies is then 3 and ResME is Math.Round(3 × LCopyCoeff). Only the
                ' stored results are rounded; L is returned unrounded.
                L = tempCYellow / tempCGreen * serieValues.CoeffB * A
                endResult.ResCopies.Result = Math.Round(L)
                endResult.ResME.Result = Math.Round(L * serieValues.LCopyCoeff)

                Say("ResME=" & endResult.ResME.Result)
                Say("ResCopies=" & endResult.ResCopies.Result)
            End If

        End If

        Return endResult

    End Function

    ''' <summary>
    ''' Производит расчет для пробы
    ''' </summary>
    ''' <param name="measureData">Данные измерения</param>
    ''' <param name="greenLR">Регрессия для зеленого канала</param>
    ''' <param name="yellowLR">Регрессия для желтого канала</param>
    ''' <param name="isRegressionsRight">Верны ли параметры регрессии</param>
    ''' <param name="serieValues">Параметры расчета серии</param>
    ''' <param name="ix">индекс пробы в массиве результатов</param>
    ''' <returns>Результат расчета точки</returns>
    ''' <remarks></remarks>
    Public Function CalculateSampleResult(ByVal measureData As SampleMeasureData, _
                              ByVal greenLR As NumericalMethods.Approximation.LinearRegression, _
                              ByVal yellowLR As NumericalMethods.Approximation.LinearRegression, _
                              ByVal isRegressionsRight As Boolean, _
                              ByVal serieValues As SerieData, _
                              ByVal ix As Integer) As EndResultData

        'для пробы
        Say("[Sample] " & (ix + 1))
        Dim L_Coeff As Double
        ' Receives the unrounded L from CalculateEndResult, or -1 when none was computed.
        Dim tmpResultL As Double
        Dim endResult As EndResultData
        Dim LMEMax As Double
        Dim LMEMin As Double

        ' Selects the scale coefficient and linear range by biomaterial. Plasma_0_2 and Plasma_1
        ' have their own sets, and every other value falls back to the 0_1 set.
        If measureData.Biomaterial = E_Biomaterials.Plasma_0_2 Then
            Say("Biomaterial=Plasma_0_2")
            L_Coeff = serieValues.CoeffA_0_2
            LMEMax = serieValues.LinMax0_2ME
            LMEMin = serieValues.LinMin0_2ME
        Else
            If measureData.Biomaterial = E_Biomaterials.Plasma_1 Then 'plasma 1mL
                Say("Biomaterial=Plasma_1")
                L_Coeff = serieValues.CoeffA_1
                LMEMax = serieValues.LinMax1ME
                LMEMin = serieValues.LinMin1ME
            Else
                Say("Biomaterial=other")
                L_Coeff = serieValues.CoeffA_0_1
                LMEMax = serieValues.LinMax0_1ME
                LMEMin = serieValues.LinMin0_1ME
            End If

        End If
        endResult = CalculateEndResult(measureData, greenLR, yellowLR, isRegressionsRight, serieValues, L_Coeff, tmpResultL)

        ' An out-of-range L is replaced by the range limit with a prefix: above LMEMax gives
        ' Больше, and below LMEMin or NaN gives Меньше. ResCopies becomes the limit times
        ' LMECoeff, rounded. Example: LMEMin 100, LMECoeff 2 and L 40 give ResME 100 and ResCopies
        ' 200, both Меньше. In-range values keep the results from CalculateEndResult.
        If isRegressionsRight And (tmpResultL <> -1) Then
            If tmpResultL > LMEMax Then
                'L>LMEmax
                Say("L > LMEMax ")
                endResult.ResME.Prefix = E_DigitalResultPrefix.Больше
                endResult.ResME.Result = LMEMax
                endResult.ResCopies.Prefix = E_DigitalResultPrefix.Больше
                endResult.ResCopies.Result = Math.Round(LMEMax * serieValues.LMECoeff)
            Else
                ' NaN ends up here because the greater-than test above is False for NaN.
                If tmpResultL < LMEMin Or Double.IsNaN(tmpResultL) Then
                    'L<LMEmin
                    Say("L < LMEMin ")
                    endResult.ResME.Prefix = E_DigitalResultPrefix.Меньше
                    endResult.ResME.Result = LMEMin
                    endResult.ResCopies.Prefix = E_DigitalResultPrefix.Меньше
                    endResult.ResCopies.Result = Math.Round(LMEMin * serieValues.LMECoeff)
                End If
            End If
        End If


        Say("************")

        Return endResult
    End Function

    ''' <summary>
    ''' Производит расчет для Р+, Р-
    ''' </summary>
    ''' <param name="measureData">Данные измерения</param>
    ''' <param name="greenLR">Регрессия для зеленого канала</param>
    ''' <param name="yellowLR">Регрессия для желтого канала</param>
    ''' <param name="isRegressionsRight">Верны ли параметры регрессии</param>
    ''' <param name="serieValues">Параметры расчета серии</param>
    ''' <param name="pcMin">Минимальная граница концентрации для Р+</param>
    ''' <param name="pcMax">Максимальная граница концентрации для Р+</param>
    ''' <param name="ix">индекс Р в массиве результатов</param>
    ''' <returns>Результат расчета точки</returns>
    ''' <remarks></remarks>
    Public Function CalculatePC(ByVal measureData As MeasureData, _
                          ByVal greenLR As NumericalMethods.Approximation.LinearRegression, _
                          ByVal yellowLR As NumericalMethods.Approximation.LinearRegression, _
                          ByVal isRegressionsRight As Boolean, _
                          ByVal serieValues As SerieData, _
                          ByVal pcMin As Double, _
                          ByVal pcMax As Double, _
                          ByVal ix As Integer) As EndResultData


        Dim tmpResultL As Double
        ' Positive controls always use CoeffA_0_1 as the scale factor, regardless of biomaterial.
        Dim endResult As EndResultData = CalculateEndResult(measureData, _
                                                            greenLR, _
                                                            yellowLR, _
                                                            isRegressionsRight, _
                                                            serieValues, _
                                                            serieValues.CoeffA_0_1, _
                                                            tmpResultL)

        Say("[PC] " & ix)
        ' The range check runs only when an L was actually computed. Otherwise the VKO reorder
        ' error from CalculateEndResult stays in place, or no message at all when regressions are
        ' invalid.
        If isRegressionsRight And (tmpResultL <> -1) Then ' находимся в нормальной ситуации
            ' Both limits are exclusive for a pass: with pcMin 100 and pcMax 1000, L = 100 or L =
            ' 1000 gets the reorder error, while L = 500 is OK. NaN is tested separately because
            ' both comparisons are False for it.
            If (tmpResultL <= pcMin) Or (tmpResultL >= pcMax) Or Double.IsNaN(tmpResultL) Then
                Say("--Err:SampleReorderCommentEng")
                SetResultErrorAndMessage(endResult, True, serieValues.SampleReorderCommentEng, serieValues.SampleReorderCommentRus) 'Р+ или Р- невалиден
            Else
                Say("Msg:OK")
                SetResultErrorAndMessage(endResult, False, serieValues.ControlOKMessageEng, serieValues.ControlOKMessageRus)
            End If
        End If

        Say("************")

        Return endResult
    End Function

    ''' <summary>
    ''' Рассчитывает концентрацию
    ''' </summary>
    ''' <param name="Ct">Ct</param>
    ''' <param name="lr">Линейная регрессия</param>
    ''' <returns>Рассчитанная по Ct концентраци ДНК</returns>
    ''' <remarks></remarks>
    Function CalculateC(ByVal Ct As Double, ByVal lr As NumericalMethods.Approximation.LinearRegression) As Double
        ' Ct is a Double and equals Single.PositiveInfinity once widened, so an infinite Ct gives
        ' concentration 0. A zero slope also returns 0 instead of dividing by zero.
        If Ct = Single.PositiveInfinity Or lr.Slope = 0 Then
            Return 0
        Else
            ' Inverts the calibration line Ct = Slope × log10(C) + Intercept. Example: Intercept
            ' 40, Slope -3.32 and Ct 30 give (30 − 40) / −3.32 ≈ 3.012, so C ≈ 10^3.012 ≈ 1028.
            Return 10 ^ ((Ct - lr.Intercept) / lr.Slope)
        End If
    End Function

#End Region 'Calculating functions


#Region "Support"


#End Region 'Support

    ''' <summary>
    ''' Appends one binding-plus-sign entry and adds ", " only once something besides the opening
    ''' "(" is present. Example with sign "+": "(" becomes "(A+", then "(A+, B+".
    ''' </summary>
    Public Sub AppendChannelBinding(ByRef errComment As Text.StringBuilder, _
                                    ByVal channelBinding As String, _
                                    ByVal sign As String)
        If errComment.Length > 1 Then
            errComment.Append(", ")
        End If
        errComment.AppendFormat("{0}{1}", channelBinding, sign)
    End Sub

    ''' <summary>
    ''' Сохраняет Ct в результаты
    ''' </summary>
    ''' <param name="measureData">Данные измерения</param>
    ''' <param name="endResult">Результаты</param>
    ''' <remarks></remarks>
    Public Sub FillCt(ByVal measureData As MeasureData, _
                      ByRef endResult As EndResultData)

        ' Ct values are stored under the point's MixName and the channel's Info.Name, so both must
        ' name entries in the result's mix and channel collections. Nothing points and channels
        ' are skipped.
        For Each pd As PointData In measureData.All.Values
            If pd IsNot Nothing Then
                For Each cd As ChannelData In pd.All.Values
                    If cd IsNot Nothing Then
                        endResult.AdditionalResults.Mixes.All(pd.MixName).Channels.All(cd.Info.Name).Ct = cd.Ct
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Создает результат точки для реагента
    ''' </summary>
    ''' <param name="measureData">Данные измерения</param>
    ''' <param name="isError">Ошибка</param>
    ''' <param name="message1">Сообщения английский</param>
    ''' <param name="message2">Сообщение русский</param>
    ''' <returns>Результат точки</returns>
    ''' <remarks></remarks>
    Public Function CreateReagentEndResult(ByVal measureData As MeasureData, _
                                           ByVal isError As Boolean, _
                                           ByVal message1 As String, _
                                           ByVal message2 As String) As EndResultData

        ' Builds a record with Ct values, NaN results and the given flag and messages.
        ' AddCalibrator uses it for each calibrator repeat and overwrites the flag and messages
        ' afterwards.
        Dim endResult As New EndResultData
        FillAdditionalResultsWithEmptyValues(endResult)
        FillResultsWithEmptyValues(endResult)
        FillCt(measureData, endResult)
        SetResultsError(endResult, isError)
        SetResultsErrorMessage(endResult, message1, message2)
        Return endResult
    End Function

    ''' <summary>
    ''' Заполняет пустыми значениями результаты
    ''' </summary>
    ''' <param name="endResult">Результат</param>
    ''' <remarks></remarks>
    Public Sub FillResultsWithEmptyValues(ByRef endResult As EndResultData)
        ' NaN means there is no numeric result. The calculation paths overwrite these values only
        ' when an L is computed or a range limit is applied.
        endResult.ResCopies.Result = Double.NaN
        endResult.ResME.Result = Double.NaN
    End Sub
    ''' <summary>
    ''' Заполняет пустыми значениями арифметические результаты
    ''' </summary>
    ''' <param name="endResult">Результат</param>
    ''' <remarks></remarks>
    Public Sub FillAdditionalResultsWithEmptyValues(ByRef endResult As EndResultData)
        ' The cDNA fields stay NaN unless CalculateEndResultBase computes concentrations with
        ' valid regressions.
        endResult.AdditionalResults.cDNA_HCV = Double.NaN
        endResult.AdditionalResults.cDNA_IC = Double.NaN

    End Sub
    ''' <summary>
    ''' Проставляет (если нужно) ошибку в повторах
    ''' </summary>
    ''' <param name="repeatsEndResult">Повторы</param>
    ''' <param name="isError">Есть ли ошибка</param>
    ''' <param name="errorMessage1">сообщение для ошибки на английском</param>
    ''' <param name="errorMessage2">Сообщение для ошибки на русском</param>
    ''' <remarks></remarks>
    Public Sub SetResultErrorAndMessage(ByRef repeatsEndResult() As EndResultData, _
                                          ByVal isError As Boolean, _
                                          ByVal errorMessage1 As String, _
                                          ByVal errorMessage2 As String)

        ' Applies the same flag and messages to every repeat in the array. A Nothing array, such
        ' as the results of a calibrator group with no measurements, is skipped.
        If repeatsEndResult IsNot Nothing Then
            For Each endResult As EndResultData In repeatsEndResult
                SetResultErrorAndMessage(endResult, isError, errorMessage1, errorMessage2)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Проставляет комментарий для результатов измерения
    ''' </summary>
    ''' <param name="endResult">Результаты</param>
    ''' <param name="isError">Есть ли ошибка</param>
    ''' <param name="errorMessage1">Комменейнтарий к ошибке на английском языке</param>
    ''' <param name="errorMessage2">Комменейнтарий к ошибке на русском языке</param>
    ''' <remarks></remarks>
    Public Sub SetResultErrorAndMessage(ByRef endResult As EndResultData, _
                                          ByVal isError As Boolean, _
                                          ByVal errorMessage1 As String, _
                                          ByVal errorMessage2 As String)
        ' Writes the flag and both messages to ResCopies and ResME, so the two result views carry
        ' the same state.
        SetResultsError(endResult, isError)
        SetResultsErrorMessage(endResult, errorMessage1, errorMessage2)
    End Sub
    ''' <summary>
    ''' Устанавоивает ошибку в результатах измерения
    ''' </summary>
    ''' <param name="endResult">Результаты</param>
    ''' <param name="isError">Есть ли ошибка</param>
    ''' <remarks></remarks>
    Public Sub SetResultsError(ByRef endResult As EndResultData, _
                               ByVal isError As Boolean)
        ' The same flag goes to both results, and the messages are set separately by
        ' SetResultsErrorMessage.
        endResult.ResCopies.IsError = isError
        endResult.ResME.IsError = isError

    End Sub

    ''' <summary>
    ''' Установка комментария к ошибке
    ''' </summary>
    ''' <param name="endResult">Результаты</param>
    ''' <param name="errorMessage1">Сообщение на английском</param>
    ''' <param name="errorMessage2">Сообщение на русском</param>
    ''' <remarks></remarks>
    Public Sub SetResultsErrorMessage(ByRef endResult As EndResultData, _
                                 ByVal errorMessage1 As String, _
                                 ByVal errorMessage2 As String)
        endResult.ResCopies.ErrorMessage1 = errorMessage1
        endResult.ResCopies.ErrorMessage2 = errorMessage2
        endResult.ResME.ErrorMessage1 = errorMessage1
        endResult.ResME.ErrorMessage2 = errorMessage2
    End Sub

    ''' <summary>
    ''' Проводит проверку результатов регрессии
    ''' </summary>
    ''' <param name="KorB">Тип реагента, для которого проводится проверка</param>
    ''' <param name="failure">Есть ли неудачный калибратор</param>
    ''' <param name="lineReg">Линейная регрессия</param>
    ''' <param name="serieValues">Параметры расчета серии</param>
    ''' <param name="resultsData">Результаты расчета серии</param>
    ''' <param name="calibrationLine">Коэффициенты линии калибровочной прямой</param>
    ''' <param name="channelAddResults">Дополнительные результаты для баннера</param>
    ''' <returns>Верны ли параметры</returns>
    ''' <remarks></remarks>
    Public Function GetRegressionParams(ByVal KorB As String, _
                                        ByVal failure As Boolean, _
                                        ByVal lineReg As NumericalMethods.Approximation.LinearRegression, _
                                        ByVal serieValues As SerieData, _
                                        ByRef resultsData As EndResultsData, _
                                        ByRef calibrationLine As GraphComponents.GraphLine, _
                                        ByRef channelAddResults As ChannelForMixAdditionalResultData) As Boolean

        ' The calibration line and the channel values are filled even after a calibrator failure,
        ' so the fitted line is still reported; only the validation is skipped.
        calibrationLine.K = lineReg.Slope
        calibrationLine.B = lineReg.Intercept

        ' The correlation coefficient is reported as an absolute value to 4 places. Slope and
        ' intercept are rounded to 3 places from the line values just copied.
        channelAddResults.CorrCoeff = Math.Round(Math.Abs(lineReg.CorrelationCoefficient), 4)
        channelAddResults.K = Math.Round(calibrationLine.K, 3)
        channelAddResults.B = Math.Round(calibrationLine.B, 3)
        ' Efficiency comes from the slope. Example: Slope −3.32 gives 10^(1 / 3.32) − 1 ≈ 2.001 −
        ' 1 ≈ 1.001.
        channelAddResults.Efficiency = Math.Round((10 ^ (-1 / lineReg.Slope) - 1), 3)


        ' With a failed calibrator the regression is reported invalid without further checks, so
        ' the messages AddCalibrator already set are not overwritten.
        If failure = False Then
            Return CheckCalibratorsRegression(KorB, lineReg, serieValues, resultsData)
        End If

        Return False


    End Function

    ''' <summary>
    ''' Проверяет регрессию калибраторов
    ''' </summary>
    ''' <param name="KorB">Тип калибратора B или K</param>
    ''' <param name="lineReg">Регрессия</param>
    ''' <param name="serieValues">Параметры расчета серии</param>
    ''' <param name="resultsData">Результаты расчета серии</param>
    ''' <returns>Верны ли результаты расчета</returns>
    ''' <remarks></remarks>
    Public Function CheckCalibratorsRegression(ByVal KorB As String, _
                                               ByRef lineReg As NumericalMethods.Approximation.LinearRegression, _
                                               ByVal serieValues As SerieData, _
                                                ByRef resultsData As EndResultsData) As Boolean

        ' Starts valid, and any failing check below clears it for good.
        Dim v_Retcheck As Boolean = True
        Dim v_Err1 As String = ""
        Dim v_Err2 As String = ""
        Dim v_Ef As Double
        ' The checks run in order, and a later failure overwrites an earlier message pair.
        ' Efficiency messages therefore take precedence over the correlation message, which takes
        ' precedence over the zero-slope message.
        If (lineReg.Slope = 0) Then
            v_Retcheck = False
            v_Err1 = serieValues.CalibratorFailureMessageEng
            v_Err2 = serieValues.CalibratorFailureMessageRus
        End If

        If Math.Abs(lineReg.CorrelationCoefficient) < serieValues.CorrCoeffMin Then
            v_Retcheck = False
            v_Err1 = serieValues.R2FailureMessageEng
            v_Err2 = serieValues.R2FailureMessageRus

        End If

        ' With a zero slope, −1 / Slope is −Infinity in Double arithmetic, 10 raised to it is 0,
        ' and the efficiency becomes −1. That value is then compared with EffMin like any other.
        v_Ef = 10 ^ (-1 / lineReg.Slope) - 1
        If v_Ef < serieValues.EffMin Then
            v_Retcheck = False
            v_Err1 = serieValues.EfLowFailureMessageEng
            v_Err2 = serieValues.EfLowFailureMessageRus
        ElseIf v_Ef > serieValues.EffMax Then
            v_Retcheck = False
            v_Err1 = serieValues.EfHighFailureMessageEng
            v_Err2 = serieValues.EfHighFailureMessageRus
        End If

        ' On failure, every repeat of the three calibrator groups of that type gets the specific
        ' message. The run comment always uses the generic calibrator failure message, whichever
        ' check failed.
        If Not v_Retcheck Then
            If KorB = "B" Then
                SetResultErrorAndMessage(resultsData.Reagents.B1, True, _
                                            v_Err1, v_Err2)
                SetResultErrorAndMessage(resultsData.Reagents.B2, True, _
                                            v_Err1, v_Err2)
                SetResultErrorAndMessage(resultsData.Reagents.B3, True, _
                                            v_Err1, v_Err2)

            Else
                SetResultErrorAndMessage(resultsData.Reagents.K1, True, _
                                            v_Err1, v_Err2)
                SetResultErrorAndMessage(resultsData.Reagents.K2, True, _
                                            v_Err1, v_Err2)
                SetResultErrorAndMessage(resultsData.Reagents.K3, True, _
                                            v_Err1, v_Err2)

            End If
            resultsData.RunStatus = E_RunStatus.Failure
            resultsData.RunComment1 = serieValues.CalibratorFailureMessageEng
            resultsData.RunComment2 = serieValues.CalibratorFailureMessageRus

        End If


        Return v_Retcheck

    End Function

    ''' <summary>
    ''' Добавляет калибраторы в регрессию
    ''' </summary>
    ''' <param name="KorB">Тип реагента: К или В</param>
    ''' <param name="calibratorRepeatsMeasureData">Измерения калибраторов</param>
    ''' <param name="concentration">Концентрация</param>
    ''' <param name="calibratorRepeatsResultData">Результаты расчета калибраторов</param>
    ''' <param name="LR">Регрессия</param>
    ''' <param name="resultsData">Результаты расчета серии</param>
    ''' <param name="failure">Ошибка</param>
    ''' <param name="serieValues">Параметры расчета серии</param>
    ''' <remarks></remarks>
    Public Sub AddCalibrator(ByVal KorB As String, _
                             ByVal calibratorRepeatsMeasureData() As MeasureData, _
                            ByVal concentration As Double, _
                            ByRef calibratorRepeatsResultData() As EndResultData, _
                            ByRef LR As NumericalMethods.Approximation.LinearRegression, _
                            ByRef resultsData As EndResultsData, _
                            ByRef failure As Boolean, _
                            ByVal serieValues As SerieData)

        ' When a calibrator group has no measurements, its result array is left as it was and no
        ' points are added.
        If calibratorRepeatsMeasureData IsNot Nothing Then
            ReDim calibratorRepeatsResultData(calibratorRepeatsMeasureData.Length - 1)
            For i As Integer = 0 To calibratorRepeatsMeasureData.Length - 1
                ' Each repeat starts as a non-error record with Ct values. Its final flag and
                ' messages are decided after its point has been added.
                calibratorRepeatsResultData(i) = CreateReagentEndResult(calibratorRepeatsMeasureData(i), False, "", "")

                ' B calibrators feed the Mix1 green Ct into the green graph and regression. Any
                ' other KorB value is treated as K and uses the yellow channel.
                If (KorB = "B") Then
                    AddCalibrationPoint(concentration, calibratorRepeatsMeasureData(i).Mix1.Green.Ct, LR, _
                        resultsData.Graphs.GreenCalibration.CalibrationPoints, failure)
                Else
                    AddCalibrationPoint(concentration, calibratorRepeatsMeasureData(i).Mix1.Yellow.Ct, LR, _
                            resultsData.Graphs.YellowCalibration.CalibrationPoints, failure)
                End If

                ' Clears the numeric results again, so calibrator records never carry copy, ME or
                ' cDNA values.
                FillResultsWithEmptyValues(calibratorRepeatsResultData(i))
                FillAdditionalResultsWithEmptyValues(calibratorRepeatsResultData(i))

                ' failure reflects this repeat and every earlier one across all calls, so once a
                ' failure is seen every following repeat is marked failed.
                If failure Then
                    SetResultsError(calibratorRepeatsResultData(i), True)
                    SetResultsErrorMessage(calibratorRepeatsResultData(i), serieValues.CalibratorFailureMessageEng, serieValues.CalibratorFailureMessageRus)
                Else
                    SetResultsError(calibratorRepeatsResultData(i), False)
                    SetResultsErrorMessage(calibratorRepeatsResultData(i), serieValues.CalibratorOKMessageEng, serieValues.CalibratorOKMessageRus)
                End If

            Next
        End If
    End Sub

    ''' <summary>
    ''' Добавляет точку в регрессию
    ''' </summary>
    ''' <param name="concentration">Концентрация</param>
    ''' <param name="Ct">Ct</param>
    ''' <param name="lineReg">Регрессия</param>
    ''' <param name="graphPoints">Точки графика</param>
    ''' <param name="failure">Ошибка</param>
    ''' <remarks></remarks>
    Public Sub AddCalibrationPoint(ByVal concentration As Double, _
                                   ByVal Ct As Double, _
                                   ByRef lineReg As NumericalMethods.Approximation.LinearRegression, _
                                   ByRef graphPoints As GraphComponents.GraphPoints, _
                                   ByRef failure As Boolean)
        Dim tmpPoint As New GraphComponents.GraphPoint
        ' X is log10 of the concentration, so 1000 gives 3 and 0 gives −Infinity. Y is the raw Ct.
        tmpPoint.X = Math.Log10(concentration)
        tmpPoint.Y = Ct
        ' The point goes into both the graph and the regression before the Ct check, so an
        ' infinite Ct still enters the fit.
        graphPoints.Points.Add(tmpPoint)
        lineReg.Add(tmpPoint.X, tmpPoint.Y)


        ' Only sets the flag and never clears it, so the caller's failure value accumulates over
        ' all points.
        If Ct = Single.PositiveInfinity Then
            failure = True
        End If


    End Sub

End Class 'Calculator
