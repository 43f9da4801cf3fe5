Imports CalculationLib
Imports NumericalMethodsLibrary

' "Calculator" class is the entry point for calculating.
Partial Public Class Calculator
	Implements ICalculator

	''' <summary>
	''' Maps the string-keyed CalculationContext into a typed SerieData and three RunResultsData
	''' sets (source, processed, filtered). It then runs ExecuteCalculate and maps the
	''' EndResultsData back into a newly created ResultContext. All reagent keys and most value
	''' keys are optional; sample lists and the calculation output are not.
	''' </summary>
	Public Function Calculate(ByVal context As CalculationContext) As ResultContext Implements ICalculator.Calculate
		' Prepare serie data.
		Dim serie As New SerieData
		' Each setting is copied only when its key is present. A missing key leaves the
		' SerieData field at its initial value instead of raising KeyNotFoundException. The
		' key strings match the SerieData property names one to one, so a new setting needs
		' both a property and a block here.
		If (context.SerieValues.ContainsKey("CorrCoeffMin")) Then
			' ContainsKey tests only the key, so an entry stored with a Nothing value still passes
			' the test and that value is assigned. The indexer that follows can't raise
			' KeyNotFoundException, because the same key was just tested on the same dictionary.
			serie.CorrCoeffMin = context.SerieValues("CorrCoeffMin")
		End If
		If (context.SerieValues.ContainsKey("ContaminationMessageRus")) Then
			' The Eng and Rus variants of a message are separate keys with separate tests, so a
			' caller can send one without the other. With only "ContaminationMessageRus" present,
			' the Rus property is filled and ContaminationMessageEng keeps its initial value.
			serie.ContaminationMessageRus = context.SerieValues("ContaminationMessageRus")
		End If
		If (context.SerieValues.ContainsKey("NoDataErrorMessageEng")) Then
			' Each block in this run writes a different SerieData property, so the blocks don't
			' depend on each other and their order has no effect. "NoDataErrorMessageEng" here and
			' "NoDataErrorMessageRus" further down could sit side by side without changing the
			' result.
			serie.NoDataErrorMessageEng = context.SerieValues("NoDataErrorMessageEng")
		End If
		If (context.SerieValues.ContainsKey("CalibratorsFailureMessageEng")) Then
			' "CalibratorsFailureMessageEng" and "CalibratorFailureMessageEng" differ by one
			' letter and fill different properties. A caller who sends the singular spelling where
			' the plural one is meant fills the other property and leaves this one at its initial
			' value, and no error is raised.
			serie.CalibratorsFailureMessageEng = context.SerieValues("CalibratorsFailureMessageEng")
		End If
		If (context.SerieValues.ContainsKey("ControlOKMessageEng")) Then
			' This method supplies no default text for a message that isn't sent. The property
			' simply keeps the value it had when SerieData was created, and any fallback has to
			' come from SerieData itself or from the code that reads it.
			serie.ControlOKMessageEng = context.SerieValues("ControlOKMessageEng")
		End If
		If (context.SerieValues.ContainsKey("R2FailureMessageEng")) Then
			' R2FailureMessageEng and its Rus partner further down are read independently, so the
			' two languages may hold different text, or one may be absent while the other is set.
			serie.R2FailureMessageEng = context.SerieValues("R2FailureMessageEng")
		End If
		If (context.SerieValues.ContainsKey("CalibratorOKMessageRus")) Then
			' CalibratorOKMessageRus and CalibratorOKMessageEng sit next to each other, but each
			' is still tested on its own. Sending both, either or neither lets the method carry on
			' normally.
			serie.CalibratorOKMessageRus = context.SerieValues("CalibratorOKMessageRus")
		End If
		If (context.SerieValues.ContainsKey("CalibratorOKMessageEng")) Then
			serie.CalibratorOKMessageEng = context.SerieValues("CalibratorOKMessageEng")
		End If
		If (context.SerieValues.ContainsKey("ContaminationMessageEng")) Then
			serie.ContaminationMessageEng = context.SerieValues("ContaminationMessageEng")
		End If
		If (context.SerieValues.ContainsKey("ReactionFailureMessageEng")) Then
			' ReactionFailureMessageEng follows the same rule as every other message key: it is
			' optional, and its absence leaves the property untouched.
			serie.ReactionFailureMessageEng = context.SerieValues("ReactionFailureMessageEng")
		End If
		If (context.SerieValues.ContainsKey("CalibratorFailureMessageRus")) Then
			serie.CalibratorFailureMessageRus = context.SerieValues("CalibratorFailureMessageRus")
		End If
		If (context.SerieValues.ContainsKey("CalibratorFailureMessageEng")) Then
			' This is the singular "CalibratorFailureMessageEng". Its Rus partner is
			' "CalibratorFailureMessageRus", three lines up, not the plural
			' "CalibratorsFailureMessageRus" that follows.
			serie.CalibratorFailureMessageEng = context.SerieValues("CalibratorFailureMessageEng")
		End If
		If (context.SerieValues.ContainsKey("CalibratorsFailureMessageRus")) Then
			' CalibratorsFailureMessageRus, in the plural, is the partner of the plural Eng key
			' near the top of this run. Mixing the two spellings pairs a message with the wrong
			' counterpart.
			serie.CalibratorsFailureMessageRus = context.SerieValues("CalibratorsFailureMessageRus")
		End If
		If (context.SerieValues.ContainsKey("R2FailureMessageRus")) Then
			serie.R2FailureMessageRus = context.SerieValues("R2FailureMessageRus")
		End If
		If (context.SerieValues.ContainsKey("FailurePos")) Then
			' FailurePos sits among the message keys, but like them it is assigned only when its
			' key exists. A caller who omits it gets SerieData's initial FailurePos rather than an
			' error.
			serie.FailurePos = context.SerieValues("FailurePos")
		End If
		If (context.SerieValues.ContainsKey("ReactionFailureMessageRus")) Then
			serie.ReactionFailureMessageRus = context.SerieValues("ReactionFailureMessageRus")
		End If
		If (context.SerieValues.ContainsKey("NoDataErrorMessageRus")) Then
			' NoDataErrorMessageRus completes the pair begun with the Eng key near the top.
			' Because the two blocks are independent, their distance from each other does not
			' matter.
			serie.NoDataErrorMessageRus = context.SerieValues("NoDataErrorMessageRus")
		End If
		If (context.SerieValues.ContainsKey("ControlOKMessageRus")) Then
			serie.ControlOKMessageRus = context.SerieValues("ControlOKMessageRus")
		End If
		If (context.SerieValues.ContainsKey("SampleReorderCommentEng")) Then
			' The four reorder comment keys, Sample and VKO in Eng and in Rus, are each read on
			' their own, so after this run any subset of them may be set.
			serie.SampleReorderCommentEng = context.SerieValues("SampleReorderCommentEng")
		End If
		If (context.SerieValues.ContainsKey("VKOReorderCommentEng")) Then
			serie.VKOReorderCommentEng = context.SerieValues("VKOReorderCommentEng")
		End If
		If (context.SerieValues.ContainsKey("SampleReorderCommentRus")) Then
			serie.SampleReorderCommentRus = context.SerieValues("SampleReorderCommentRus")
		End If
		If (context.SerieValues.ContainsKey("VKOReorderCommentRus")) Then
			serie.VKOReorderCommentRus = context.SerieValues("VKOReorderCommentRus")
		End If
		If (context.SerieValues.ContainsKey("PC1max")) Then
			' PC1max and PC1min are stored as given. Nothing here checks that both arrive or that
			' the minimum is below the maximum, so a caller sending only "PC1max" leaves PC1min at
			' its initial value.
			serie.PC1max = context.SerieValues("PC1max")
		End If
		If (context.SerieValues.ContainsKey("PC1min")) Then
			serie.PC1min = context.SerieValues("PC1min")
		End If
		If (context.SerieValues.ContainsKey("CoeffA_0_1")) Then
			' CoeffA_0_1, CoeffA_1 and CoeffA_0_2 are three separate keys read in blocks spread
			' across this run, so any one of them can be present without the others.
			serie.CoeffA_0_1 = context.SerieValues("CoeffA_0_1")
		End If
		If (context.SerieValues.ContainsKey("BminusVKOCommentRus")) Then
			' BminusVKOCommentRus and BminusVKOCommentEng follow the same per-language rule as the
			' other comment keys: each language is optional on its own.
			serie.BminusVKOCommentRus = context.SerieValues("BminusVKOCommentRus")
		End If
		If (context.SerieValues.ContainsKey("BminusVKOCommentEng")) Then
			serie.BminusVKOCommentEng = context.SerieValues("BminusVKOCommentEng")
		End If
		If (context.SerieValues.ContainsKey("FailureNeg")) Then
			' FailureNeg is read apart from FailurePos, so the two can be set independently.
			' Supplying one leaves the other at its initial value.
			serie.FailureNeg = context.SerieValues("FailureNeg")
		End If
		If (context.SerieValues.ContainsKey("EfHighFailureMessageEng")) Then
			' The EfHigh and EfLow messages come as four keys, two per language. Each is tested on
			' its own, so a high message can be present while its low counterpart is absent.
			serie.EfHighFailureMessageEng = context.SerieValues("EfHighFailureMessageEng")
		End If
		If (context.SerieValues.ContainsKey("EfHighFailureMessageRus")) Then
			serie.EfHighFailureMessageRus = context.SerieValues("EfHighFailureMessageRus")
		End If
		If (context.SerieValues.ContainsKey("EfLowFailureMessageEng")) Then
			serie.EfLowFailureMessageEng = context.SerieValues("EfLowFailureMessageEng")
		End If
		If (context.SerieValues.ContainsKey("EfLowFailureMessageRus")) Then
			serie.EfLowFailureMessageRus = context.SerieValues("EfLowFailureMessageRus")
		End If
		If (context.SerieValues.ContainsKey("EffMax")) Then
			' EffMax and EffMin are copied without being compared, the same as PC1max and PC1min.
			' A pair sent in the wrong order reaches ExecuteCalculate unchanged.
			serie.EffMax = context.SerieValues("EffMax")
		End If
		If (context.SerieValues.ContainsKey("EffMin")) Then
			serie.EffMin = context.SerieValues("EffMin")
		End If
		If (context.SerieValues.ContainsKey("LinMin1ME")) Then
			' The six LinMin and LinMax keys ending in "ME" are interleaved with unrelated keys
			' such as CoeffB. Since each block writes only its own property, the interleaving does
			' not matter.
			serie.LinMin1ME = context.SerieValues("LinMin1ME")
		End If
		If (context.SerieValues.ContainsKey("LinMax0_1ME")) Then
			serie.LinMax0_1ME = context.SerieValues("LinMax0_1ME")
		End If
		If (context.SerieValues.ContainsKey("LinMax0_2ME")) Then
			serie.LinMax0_2ME = context.SerieValues("LinMax0_2ME")
		End If
		If (context.SerieValues.ContainsKey("LinMax1ME")) Then
			serie.LinMax1ME = context.SerieValues("LinMax1ME")
		End If
		If (context.SerieValues.ContainsKey("LinMin0_1ME")) Then
			serie.LinMin0_1ME = context.SerieValues("LinMin0_1ME")
		End If
		If (context.SerieValues.ContainsKey("CoeffB")) Then
			' CoeffB is a single key, unlike the three CoeffA variants. It is assigned only when
			' present.
			serie.CoeffB = context.SerieValues("CoeffB")
		End If
		If (context.SerieValues.ContainsKey("LinMin0_2ME")) Then
			serie.LinMin0_2ME = context.SerieValues("LinMin0_2ME")
		End If
		If (context.SerieValues.ContainsKey("PC2max")) Then
			' PC2max and PC2min are separated by the CoeffA keys. As with PC1, this method checks
			' neither their order nor whether both are present.
			serie.PC2max = context.SerieValues("PC2max")
		End If
		If (context.SerieValues.ContainsKey("CoeffA_1")) Then
			serie.CoeffA_1 = context.SerieValues("CoeffA_1")
		End If
		If (context.SerieValues.ContainsKey("CoeffA_0_2")) Then
			serie.CoeffA_0_2 = context.SerieValues("CoeffA_0_2")
		End If
		If (context.SerieValues.ContainsKey("PC2min")) Then
			serie.PC2min = context.SerieValues("PC2min")
		End If
		If (context.SerieValues.ContainsKey("C_K2")) Then
			' The C_ keys, C_K1 to C_K3, C_B1 to C_B3 and C_VKOmax, are copied one by one in no
			' numeric order. The order carries no meaning, because each block writes its own
			' property.
			serie.C_K2 = context.SerieValues("C_K2")
		End If
		If (context.SerieValues.ContainsKey("C_B2")) Then
			serie.C_B2 = context.SerieValues("C_B2")
		End If
		If (context.SerieValues.ContainsKey("C_B1")) Then
			serie.C_B1 = context.SerieValues("C_B1")
		End If
		If (context.SerieValues.ContainsKey("C_K1")) Then
			serie.C_K1 = context.SerieValues("C_K1")
		End If
		If (context.SerieValues.ContainsKey("C_VKOmax")) Then
			serie.C_VKOmax = context.SerieValues("C_VKOmax")
		End If
		If (context.SerieValues.ContainsKey("LinMin_1_C")) Then
			' This key is spelled "LinMin_1_C", with underscores around the 1, unlike "LinMin1ME"
			' above. A caller sending "LinMin1C" would find no match, and LinMin_1_C would keep
			' its initial value.
			serie.LinMin_1_C = context.SerieValues("LinMin_1_C")
		End If
		If (context.SerieValues.ContainsKey("LinMax0_1C")) Then
			' "LinMax0_1C" has no underscore before the C, unlike "LinMin_1_C". The exact spelling
			' of each key must be kept when the caller builds SerieValues.
			serie.LinMax0_1C = context.SerieValues("LinMax0_1C")
		End If
		If (context.SerieValues.ContainsKey("LinMax0_2C")) Then
			serie.LinMax0_2C = context.SerieValues("LinMax0_2C")
		End If
		If (context.SerieValues.ContainsKey("C_B3")) Then
			serie.C_B3 = context.SerieValues("C_B3")
		End If
		If (context.SerieValues.ContainsKey("LinMin0_1C")) Then
			serie.LinMin0_1C = context.SerieValues("LinMin0_1C")
		End If
		If (context.SerieValues.ContainsKey("C_K3")) Then
			serie.C_K3 = context.SerieValues("C_K3")
		End If
		If (context.SerieValues.ContainsKey("LinMax_1_C")) Then
			' LinMax_1_C uses the same underscore pattern as LinMin_1_C and pairs with that key.
			' Each of the two is still optional on its own.
			serie.LinMax_1_C = context.SerieValues("LinMax_1_C")
		End If
		If (context.SerieValues.ContainsKey("LinMin0_2C")) Then
			serie.LinMin0_2C = context.SerieValues("LinMin0_2C")
		End If
		If (context.SerieValues.ContainsKey("LMECoeff")) Then
			' LMECoeff and LCopyCoeff are the last settings. After this block serie is not written
			' again in this method, and it goes unchanged into ExecuteCalculate.
			serie.LMECoeff = context.SerieValues("LMECoeff")
		End If
		If (context.SerieValues.ContainsKey("LCopyCoeff")) Then
			serie.LCopyCoeff = context.SerieValues("LCopyCoeff")
		End If

		' Prepare source run results data.
		Dim sourceRunResults As New RunResultsData
		' Every reagent key is optional. A reagent that is absent, Nothing or empty produces
		' no array here, and it then gets no entry in ReagentResults unless ExecuteCalculate
		' supplies one.
		If (context.SourceMeasuredValues.ReagentValues.ContainsKey("K1")) Then
			' AndAlso short-circuits, so Count is read only after the list is known not to be
			' Nothing. With And, both operands would be evaluated, and a Nothing list would raise
			' NullReferenceException here. The ContainsKey test one line up has to come first,
			' because this indexer would throw on an absent key.
			If (context.SourceMeasuredValues.ReagentValues("K1") IsNot Nothing _
				AndAlso context.SourceMeasuredValues.ReagentValues("K1").Count > 0) Then
				' VB array bounds are upper bounds, so Count - 1 gives exactly Count slots,
				' e.g. 3 measurements give indices 0 to 2. The array is only created when the
				' key exists and the list is neither Nothing nor empty. Otherwise K1 keeps
				' whatever RunResultsData gave it.
				sourceRunResults.Reagents.K1 = New MeasureData(context.SourceMeasuredValues.ReagentValues("K1").Count - 1) {}
				' index is declared inside this If block, so each reagent block gets its own
				' counter starting at 0. It is separate from the method-level i used for the
				' sample lists.
				Dim index As Integer = 0
				' Each element and its Points dictionary are used without a Nothing check. Every
				' MeasureContext in the list must therefore be non-Nothing and carry a Points
				' dictionary; a Nothing element stops the whole call with NullReferenceException.
				For Each data As MeasureContext In context.SourceMeasuredValues.ReagentValues("K1")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					' Only the "Mix1" point is copied, and any other mix in data.Points is
					' dropped. A measurement without "Mix1" still yields an entry, with an
					' empty point dictionary.
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						' Only the "Green" and "Yellow" channels are carried over; other
						' channel keys are ignored. A missing channel is simply absent from
						' mixChannels, so later code must check for it before indexing.
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							' Dim with As New inside the If creates a fresh ChannelData on each
							' pass, so Green data from one measurement is never carried into the
							' next.
							Dim channel As New ChannelData
							' Info comes from the run-wide ChannelsInfo table, not from the
							' measurement. If that table lacks "Mix1" or the channel, Info
							' stays unset while Ct and fluorescence are still copied.
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								' The two ChannelsInfo lookups are nested, so the inner
								' ContainsKey never runs on an absent "Mix1" entry, and a run with
								' no channel info still converts.
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									' The same ChannelsInfo entry is assigned to the Green channel
									' of every measurement in every reagent, sample and data set.
									' Info therefore does not vary from one measurement to the
									' next.
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							' Ct, FluorescenceValues and Threashold are each optional. A
							' missing key leaves that ChannelData field at its initial value
							' instead of raising KeyNotFoundException.
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								' Channels("Green").Values is indexed with no Nothing check, so
								' every Green channel entry must carry a Values dictionary, even
								' an empty one.
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								' FluorescenceValues is assigned as the caller stored it. No
								' length or content check happens here, so ExecuteCalculate sees
								' whatever the caller put in.
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							' The key is spelled "Threashold", and it must match the key the
							' MeasureContext producer uses. If the spelling changes on one
							' side only, the threshold silently stays unset.
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							' mixChannels is new for this measurement and "Green" is the first key
							' added, so this Add cannot meet a duplicate.
							mixChannels.Add("Green", channel)
						End If
						' The Yellow block mirrors the Green block line for line. A change to how
						' one channel is copied has to be made in both, and in every reagent,
						' sample and data-set block that repeats them.
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									' Yellow Info comes from ChannelsInfo("Mix1")("Yellow"). A
									' table that holds Green info but no Yellow info leaves only
									' the Yellow channels without Info.
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							' "Green" is the only other key that can already be in mixChannels, so
							' this Add cannot throw either. A measurement with neither channel
							' still gets a "Mix1" point, built on an empty channel dictionary.
							mixChannels.Add("Yellow", channel)
						End If
						' MixName is set to the same string as the dictionary key, so a
						' PointData taken out of the dictionary still carries its mix name.
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						' mixPoints was created empty in this pass and only ever receives "Mix1",
						' so it holds at most one entry and this Add cannot throw.
						mixPoints.Add("Mix1", newValue)
					End If
					' The index advances even when the measurement has no "Mix1" point. Such a
					' slot gets a MeasureData built on an empty dictionary instead of being
					' skipped, so position k in the array always matches the k-th input
					' measurement.
					sourceRunResults.Reagents.K1(index) = New MeasureData(mixPoints)
					' For Each visits each of the Count elements once, so the last write lands at
					' Count - 1. For example, 3 measurements are written to slots 0, 1 and 2, and
					' index ends at 3, which is not used again.
					index += 1
				Next
			End If
		End If
		' Same conversion rules as K1: one slot per input measurement, and only "Mix1" with
		' Green and Yellow channels.
		If (context.SourceMeasuredValues.ReagentValues.ContainsKey("K2")) Then
			' From here on, each reagent block differs from K1 only in its key string and its
			' Reagents field. The key appears four times per block and must match the field
			' written, or one reagent's data lands in another reagent's slot.
			If (context.SourceMeasuredValues.ReagentValues("K2") IsNot Nothing _
				AndAlso context.SourceMeasuredValues.ReagentValues("K2").Count > 0) Then
				' The array is sized from ReagentValues("K2") and filled from the same list, so
				' its length equals the K2 input count. With 4 K2 measurements it has slots 0 to
				' 3.
				sourceRunResults.Reagents.K2 = New MeasureData(context.SourceMeasuredValues.ReagentValues("K2").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.SourceMeasuredValues.ReagentValues("K2")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					' A K2 measurement without "Mix1" still takes its slot, as in K1, because the
					' array write below this If runs on every pass.
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' Writes go to Reagents.K2, which matches the "K2" key used in the sizing and
					' loop lines of this block.
					sourceRunResults.Reagents.K2(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Same conversion rules as K1.
		If (context.SourceMeasuredValues.ReagentValues.ContainsKey("K3")) Then
			' If ReagentValues has no "K3" key, or its list is Nothing or empty, Reagents.K3 is
			' never assigned and this whole block does nothing.
			If (context.SourceMeasuredValues.ReagentValues("K3") IsNot Nothing _
				AndAlso context.SourceMeasuredValues.ReagentValues("K3").Count > 0) Then
				' Sizing and filling both read ReagentValues("K3"), so the array has exactly one
				' slot per K3 measurement.
				sourceRunResults.Reagents.K3 = New MeasureData(context.SourceMeasuredValues.ReagentValues("K3").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.SourceMeasuredValues.ReagentValues("K3")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						' Only the Green and Yellow channels of "Mix1" are read for K3 as well.
						' Any other channel a K3 measurement carries does not reach
						' ExecuteCalculate.
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' index is a new local for this block, so K3 writes start at slot 0 however
					' many K2 measurements came before.
					sourceRunResults.Reagents.K3(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Same conversion rules as K1.
		If (context.SourceMeasuredValues.ReagentValues.ContainsKey("B1")) Then
			' B1 is handled as the K reagents are: an absent key, a Nothing list and an empty list
			' all leave Reagents.B1 untouched.
			If (context.SourceMeasuredValues.ReagentValues("B1") IsNot Nothing _
				AndAlso context.SourceMeasuredValues.ReagentValues("B1").Count > 0) Then
				' With 2 B1 measurements this creates B1(0) and B1(1), and the loop below fills
				' both.
				sourceRunResults.Reagents.B1 = New MeasureData(context.SourceMeasuredValues.ReagentValues("B1").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.SourceMeasuredValues.ReagentValues("B1")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' Each B1 slot holds a MeasureData built on that pass's own mixPoints
					' dictionary, never one shared with another slot.
					sourceRunResults.Reagents.B1(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Same conversion rules as K1.
		If (context.SourceMeasuredValues.ReagentValues.ContainsKey("B2")) Then
			' B2 repeats the conversion. Only "Mix1" and its Green and Yellow channels are kept,
			' whatever else a B2 measurement carries.
			If (context.SourceMeasuredValues.ReagentValues("B2") IsNot Nothing _
				AndAlso context.SourceMeasuredValues.ReagentValues("B2").Count > 0) Then
				' The size comes from the B2 list alone. Nothing compares it with the other
				' reagents, so B2 may hold more or fewer slots than B1.
				sourceRunResults.Reagents.B2 = New MeasureData(context.SourceMeasuredValues.ReagentValues("B2").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.SourceMeasuredValues.ReagentValues("B2")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					' A B2 measurement without a "Mix1" point yields a MeasureData on an empty
					' dictionary, so its slot is filled but holds no channel data.
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' The B2 slot index follows the enumeration order of the B2 list, so slot k
					' holds the k-th B2 measurement as the caller ordered them.
					sourceRunResults.Reagents.B2(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Same conversion rules as K1.
		If (context.SourceMeasuredValues.ReagentValues.ContainsKey("B3")) Then
			' B3 follows the same rules. An empty B3 list is treated like an absent key, and
			' Reagents.B3 is not assigned.
			If (context.SourceMeasuredValues.ReagentValues("B3") IsNot Nothing _
				AndAlso context.SourceMeasuredValues.ReagentValues("B3").Count > 0) Then
				' The array is created once, before the loop, so every pass of the loop below
				' writes into this same B3 array.
				sourceRunResults.Reagents.B3 = New MeasureData(context.SourceMeasuredValues.ReagentValues("B3").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.SourceMeasuredValues.ReagentValues("B3")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						' Green for B3 gets its Info from the run-wide table as well, so a B3
						' channel has the same Info as a K1 channel of the same colour.
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' B3 writes stay within the array, because the loop and the sizing both use
					' ReagentValues("B3").
					sourceRunResults.Reagents.B3(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Same conversion rules as K1.
		If (context.SourceMeasuredValues.ReagentValues.ContainsKey("Bminus")) Then
			' "Bminus" must match the caller's key exactly for its data to be read. A differently
			' spelled key leaves Reagents.Bminus unassigned without any error.
			If (context.SourceMeasuredValues.ReagentValues("Bminus") IsNot Nothing _
				AndAlso context.SourceMeasuredValues.ReagentValues("Bminus").Count > 0) Then
				' With 1 Bminus measurement this gives a single slot, Bminus(0), which the first
				' and only pass of the loop fills.
				sourceRunResults.Reagents.Bminus = New MeasureData(context.SourceMeasuredValues.ReagentValues("Bminus").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.SourceMeasuredValues.ReagentValues("Bminus")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					' A Bminus measurement whose "Mix1" point lacks both channels still yields a
					' PointData named "Mix1", built on an empty channel dictionary.
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' Writes go to Reagents.Bminus. Its key appears in four places in this block,
					' and all of them must stay in step with this field.
					sourceRunResults.Reagents.Bminus(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Same conversion rules as K1.
		If (context.SourceMeasuredValues.ReagentValues.ContainsKey("Kminus")) Then
			' Kminus has the same optional handling: an absent key, a Nothing list or an empty one
			' skips the block.
			If (context.SourceMeasuredValues.ReagentValues("Kminus") IsNot Nothing _
				AndAlso context.SourceMeasuredValues.ReagentValues("Kminus").Count > 0) Then
				' The Kminus array length is taken from the Kminus list alone, independent of
				' Bminus or any other reagent.
				sourceRunResults.Reagents.Kminus = New MeasureData(context.SourceMeasuredValues.ReagentValues("Kminus").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.SourceMeasuredValues.ReagentValues("Kminus")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					' Only "Mix1" is looked up in a Kminus measurement; other mix keys in
					' data.Points are dropped here as for every reagent.
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' index grows by one per Kminus measurement, so slot k holds the k-th Kminus
					' entry.
					sourceRunResults.Reagents.Kminus(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Same conversion rules as K1.
		If (context.SourceMeasuredValues.ReagentValues.ContainsKey("PC1")) Then
			' PC1 is converted like the other reagents. An empty PC1 list gives no array, unlike
			' an empty sample list, which gives a zero-length array.
			If (context.SourceMeasuredValues.ReagentValues("PC1") IsNot Nothing _
				AndAlso context.SourceMeasuredValues.ReagentValues("PC1").Count > 0) Then
				' With 2 PC1 measurements this creates PC1(0) and PC1(1). The Count > 0 guard
				' above ensures this line never runs with Count 0.
				sourceRunResults.Reagents.PC1 = New MeasureData(context.SourceMeasuredValues.ReagentValues("PC1").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.SourceMeasuredValues.ReagentValues("PC1")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					' As in the other blocks, a PC1 measurement without "Mix1" still consumes a
					' slot, so the array has no gaps.
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' PC1 results are written to Reagents.PC1, matching the "PC1" key read in this
					' block.
					sourceRunResults.Reagents.PC1(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Same conversion rules as K1.
		If (context.SourceMeasuredValues.ReagentValues.ContainsKey("PC2")) Then
			' PC2 is the last source reagent. After this block, sourceRunResults.Reagents holds an
			' array only for the keys whose lists were present and non-empty.
			If (context.SourceMeasuredValues.ReagentValues("PC2") IsNot Nothing _
				AndAlso context.SourceMeasuredValues.ReagentValues("PC2").Count > 0) Then
				' The PC2 array is sized independently of PC1, so the two may differ in length.
				sourceRunResults.Reagents.PC2 = New MeasureData(context.SourceMeasuredValues.ReagentValues("PC2").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.SourceMeasuredValues.ReagentValues("PC2")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					' Only "Mix1" is read from each PC2 measurement, as for every other reagent in
					' this method.
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' With 3 PC2 measurements the writes go to PC2(0), PC2(1) and PC2(2), and the
					' loop ends with index at 3.
					sourceRunResults.Reagents.PC2(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Samples is read with no Nothing check, so each measured value set must carry a list.
		' A count of 0 gives New SampleMeasureData(-1) {}, which is a legal zero-length array,
		' and the loop below then does nothing.
		sourceRunResults.Samples = New SampleMeasureData(context.SourceMeasuredValues.Samples.Count - 1) {}
		' i is declared once at method level and is shared by the source, processed and filtered
		' sample loops and the result loop, unlike the per-block index used for reagents.
		Dim i As Integer = 0
		' The sample list is enumerated directly, so every element must be non-Nothing and carry a
		' Points dictionary, as for reagents.
		For Each sample As MeasureContext In context.SourceMeasuredValues.Samples
			' Create point data.
			Dim mixPoints As New Dictionary(Of String, PointData)
			' A sample without "Mix1" still gets its slot, its Age, Sex and Biomaterial, so only
			' its point data is empty.
			If (sample.Points.ContainsKey("Mix1")) Then
				' Create channel data.
				Dim mixChannels As New Dictionary(Of String, ChannelData)
				' Sample channels take Info from the same ChannelsInfo entries as reagent
				' channels. There is no sample-specific channel table.
				If (sample.Points("Mix1").Channels.ContainsKey("Green")) Then
					Dim channel As New ChannelData
					If (context.ChannelsInfo.ContainsKey("Mix1")) Then
						If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
							channel.Info = context.ChannelsInfo("Mix1")("Green")
						End If
					End If
					If (sample.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
						channel.Ct = sample.Points("Mix1").Channels("Green").Values("Ct")
					End If
					' The sample's Green fluorescence is copied under the same
					' "FluorescenceValues" key rule as for reagents; an absent key leaves the
					' field at its initial value.
					If (sample.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
						channel.FluorescenceValues = sample.Points("Mix1").Channels("Green").Values("FluorescenceValues")
					End If
					If (sample.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
						channel.Threashold = sample.Points("Mix1").Channels("Green").Values("Threashold")
					End If
					mixChannels.Add("Green", channel)
				End If
				If (sample.Points("Mix1").Channels.ContainsKey("Yellow")) Then
					Dim channel As New ChannelData
					If (context.ChannelsInfo.ContainsKey("Mix1")) Then
						If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
							channel.Info = context.ChannelsInfo("Mix1")("Yellow")
						End If
					End If
					If (sample.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
						channel.Ct = sample.Points("Mix1").Channels("Yellow").Values("Ct")
					End If
					If (sample.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
						channel.FluorescenceValues = sample.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
					End If
					If (sample.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
						channel.Threashold = sample.Points("Mix1").Channels("Yellow").Values("Threashold")
					End If
					mixChannels.Add("Yellow", channel)
				End If
				' The PointData built here is named "Mix1" like the reagent points, so sample and
				' reagent data share the same mix naming.
				Dim newValue As New PointData(mixChannels)
				newValue.MixName = "Mix1"
				mixPoints.Add("Mix1", newValue)
			End If
			' The SampleMeasureData is stored in the array first, and Age, Sex and Biomaterial are
			' then set through Samples(i), so they end up on the entry held in slot i.
			sourceRunResults.Samples(i) = New SampleMeasureData(mixPoints)
			' Age and Sex are copied for every sample, including one without a "Mix1" point,
			' so sample slots stay aligned with the input list.
			sourceRunResults.Samples(i).Age = sample.Age
			' Sex is assigned as the caller gave it, with no mapping, unlike Biomaterial, which is
			' translated from a string below.
			sourceRunResults.Samples(i).Sex = sample.Sex
			' Only these four exact strings are mapped. Any other value leaves Biomaterial at
			' whatever SampleMeasureData starts with, and no error is raised.
			If (sample.Biomaterial = "NotDetermined") Then
				' Each test uses the VB string = operator, which treats a Nothing Biomaterial like
				' an empty string. A Nothing value therefore matches none of the four branches and
				' raises no error.
				sourceRunResults.Samples(i).Biomaterial = E_Biomaterials.NotDetermined
			ElseIf (sample.Biomaterial = "Plasma_1") Then
				' Each branch needs exact equality, so "Plasma_1" cannot fall into the "Plasma"
				' branch even though it starts with the same text. The order of the ElseIf
				' branches therefore has no effect.
				sourceRunResults.Samples(i).Biomaterial = E_Biomaterials.Plasma_1
			ElseIf (sample.Biomaterial = "Plasma_0_2") Then
				' The string and the enum member share the name Plasma_0_2, but the mapping is
				' written out by hand. A new E_Biomaterials member needs a new branch here and in
				' the processed and filtered sample loops.
				sourceRunResults.Samples(i).Biomaterial = E_Biomaterials.Plasma_0_2
			ElseIf (sample.Biomaterial = "Plasma") Then
				' "Plasma" is the last mapped string. After this If, a sample with any unmapped
				' string keeps SampleMeasureData's initial Biomaterial.
				sourceRunResults.Samples(i).Biomaterial = E_Biomaterials.Plasma
			End If
			' After the last sample, i equals the sample count, for example 5 for five samples,
			' which is one past the last slot.
			i += 1
		Next

		' Prepare processed run results data.
		Dim processedRunResults As New RunResultsData
		' The processed values are converted with exactly the same rules as the source values.
		' Info comes from the same ChannelsInfo entries, so all three sets share channel info.
		If (context.ProcessedMeasuredValues.ReagentValues.ContainsKey("K1")) Then
			' The processed K1 block reads only ProcessedMeasuredValues, so its array length
			' follows the processed list and may differ from the source K1 length.
			If (context.ProcessedMeasuredValues.ReagentValues("K1") IsNot Nothing _
				AndAlso context.ProcessedMeasuredValues.ReagentValues("K1").Count > 0) Then
				' With 3 processed K1 entries this creates slots 0 to 2, whatever the source K1
				' array holds.
				processedRunResults.Reagents.K1 = New MeasureData(context.ProcessedMeasuredValues.ReagentValues("K1").Count - 1) {}
				' index is again a fresh local, so the processed K1 count starts at 0, independent
				' of the source blocks.
				Dim index As Integer = 0
				For Each data As MeasureContext In context.ProcessedMeasuredValues.ReagentValues("K1")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					' A processed K1 measurement without "Mix1" still takes its slot, keeping slot
					' k aligned with the k-th processed entry.
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									' Processed channels look up Info in context.ChannelsInfo, the
									' same table as the source data. There is no separate table
									' per data set.
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' Writes go to processedRunResults, not sourceRunResults. A block copied
					' between sections must change this target together with the
					' ProcessedMeasuredValues reads.
					processedRunResults.Reagents.K1(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Processed K2 follows the K1 rules. An absent, Nothing or empty processed K2 list leaves
		' processedRunResults.Reagents.K2 unassigned, even when the source K2 array was filled.
		If (context.ProcessedMeasuredValues.ReagentValues.ContainsKey("K2")) Then
			If (context.ProcessedMeasuredValues.ReagentValues("K2") IsNot Nothing _
				AndAlso context.ProcessedMeasuredValues.ReagentValues("K2").Count > 0) Then
				' The processed K2 array is sized from the processed K2 list, and the loop below
				' fills it from that same list.
				processedRunResults.Reagents.K2 = New MeasureData(context.ProcessedMeasuredValues.ReagentValues("K2").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.ProcessedMeasuredValues.ReagentValues("K2")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					' Only "Mix1" is read from processed K2 measurements, exactly as in the source
					' section.
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' Processed K2 writes go to processedRunResults.Reagents.K2, matching the "K2"
					' reads in this block.
					processedRunResults.Reagents.K2(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Processed K3 follows the same pattern. Any of its three guards failing leaves
		' processedRunResults.Reagents.K3 untouched.
		If (context.ProcessedMeasuredValues.ReagentValues.ContainsKey("K3")) Then
			If (context.ProcessedMeasuredValues.ReagentValues("K3") IsNot Nothing _
				AndAlso context.ProcessedMeasuredValues.ReagentValues("K3").Count > 0) Then
				' With 2 processed K3 entries this gives slots 0 and 1, each filled once by the
				' loop.
				processedRunResults.Reagents.K3 = New MeasureData(context.ProcessedMeasuredValues.ReagentValues("K3").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.ProcessedMeasuredValues.ReagentValues("K3")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' The processed K3 target must match the ProcessedMeasuredValues("K3") reads
					' above, or data from one section lands in another.
					processedRunResults.Reagents.K3(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Processed B1 is optional, like every reagent in each of the three sections.
		If (context.ProcessedMeasuredValues.ReagentValues.ContainsKey("B1")) Then
			If (context.ProcessedMeasuredValues.ReagentValues("B1") IsNot Nothing _
				AndAlso context.ProcessedMeasuredValues.ReagentValues("B1").Count > 0) Then
				' The array length equals the processed B1 count and nothing else; source and
				' filtered B1 counts play no part.
				processedRunResults.Reagents.B1 = New MeasureData(context.ProcessedMeasuredValues.ReagentValues("B1").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.ProcessedMeasuredValues.ReagentValues("B1")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					' A processed B1 measurement without "Mix1" yields a slot with an empty point
					' dictionary.
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' Each processed B1 slot receives its own MeasureData built on that pass's
					' dictionary.
					processedRunResults.Reagents.B1(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Processed B2 uses the same three guards as every other reagent: the key, a non-Nothing
		' list and a positive count.
		If (context.ProcessedMeasuredValues.ReagentValues.ContainsKey("B2")) Then
			If (context.ProcessedMeasuredValues.ReagentValues("B2") IsNot Nothing _
				AndAlso context.ProcessedMeasuredValues.ReagentValues("B2").Count > 0) Then
				' The processed B2 array has one slot per processed B2 measurement.
				processedRunResults.Reagents.B2 = New MeasureData(context.ProcessedMeasuredValues.ReagentValues("B2").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.ProcessedMeasuredValues.ReagentValues("B2")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' Processed B2 results go to processedRunResults.Reagents.B2.
					processedRunResults.Reagents.B2(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Processed B3 follows the same optional handling.
		If (context.ProcessedMeasuredValues.ReagentValues.ContainsKey("B3")) Then
			If (context.ProcessedMeasuredValues.ReagentValues("B3") IsNot Nothing _
				AndAlso context.ProcessedMeasuredValues.ReagentValues("B3").Count > 0) Then
				' With 4 processed B3 entries this creates slots 0 to 3.
				processedRunResults.Reagents.B3 = New MeasureData(context.ProcessedMeasuredValues.ReagentValues("B3").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.ProcessedMeasuredValues.ReagentValues("B3")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' The B3 slot index advances once per processed B3 measurement, with or
					' without a "Mix1" point.
					processedRunResults.Reagents.B3(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Processed Bminus is read only when "Bminus" is present and its list is non-empty.
		If (context.ProcessedMeasuredValues.ReagentValues.ContainsKey("Bminus")) Then
			If (context.ProcessedMeasuredValues.ReagentValues("Bminus") IsNot Nothing _
				AndAlso context.ProcessedMeasuredValues.ReagentValues("Bminus").Count > 0) Then
				' The processed Bminus array is sized from its own list, independent of the source
				' Bminus count.
				processedRunResults.Reagents.Bminus = New MeasureData(context.ProcessedMeasuredValues.ReagentValues("Bminus").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.ProcessedMeasuredValues.ReagentValues("Bminus")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' Processed Bminus writes go to processedRunResults.Reagents.Bminus.
					processedRunResults.Reagents.Bminus(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Processed Kminus has the same guards and the same "Mix1", Green and Yellow filtering.
		If (context.ProcessedMeasuredValues.ReagentValues.ContainsKey("Kminus")) Then
			If (context.ProcessedMeasuredValues.ReagentValues("Kminus") IsNot Nothing _
				AndAlso context.ProcessedMeasuredValues.ReagentValues("Kminus").Count > 0) Then
				' One slot is created per processed Kminus measurement.
				processedRunResults.Reagents.Kminus = New MeasureData(context.ProcessedMeasuredValues.ReagentValues("Kminus").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.ProcessedMeasuredValues.ReagentValues("Kminus")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' Processed Kminus slot k holds the k-th processed Kminus entry.
					processedRunResults.Reagents.Kminus(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Processed PC1 follows the same rules. An empty processed PC1 list leaves Reagents.PC1
		' unassigned here.
		If (context.ProcessedMeasuredValues.ReagentValues.ContainsKey("PC1")) Then
			If (context.ProcessedMeasuredValues.ReagentValues("PC1") IsNot Nothing _
				AndAlso context.ProcessedMeasuredValues.ReagentValues("PC1").Count > 0) Then
				' The processed PC1 length follows the processed list only.
				processedRunResults.Reagents.PC1 = New MeasureData(context.ProcessedMeasuredValues.ReagentValues("PC1").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.ProcessedMeasuredValues.ReagentValues("PC1")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' Processed PC1 results are written to processedRunResults.Reagents.PC1.
					processedRunResults.Reagents.PC1(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Processed PC2 is the last processed reagent. After it, processedRunResults.Reagents
		' holds arrays only for the keys whose processed lists were present and non-empty.
		If (context.ProcessedMeasuredValues.ReagentValues.ContainsKey("PC2")) Then
			If (context.ProcessedMeasuredValues.ReagentValues("PC2") IsNot Nothing _
				AndAlso context.ProcessedMeasuredValues.ReagentValues("PC2").Count > 0) Then
				' With 3 processed PC2 entries this creates PC2(0) to PC2(2).
				processedRunResults.Reagents.PC2 = New MeasureData(context.ProcessedMeasuredValues.ReagentValues("PC2").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.ProcessedMeasuredValues.ReagentValues("PC2")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' Processed PC2 writes go to processedRunResults.Reagents.PC2.
					processedRunResults.Reagents.PC2(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' The same precondition as for source samples applies: Samples must not be Nothing,
		' and an empty list gives a zero-length array.
		processedRunResults.Samples = New SampleMeasureData(context.ProcessedMeasuredValues.Samples.Count - 1) {}
		' The same i serves all three sample loops and the result loop. Resetting it to 0
		' makes the processed samples start at slot 0; without it, writing would start past
		' the end of the array and fail.
		i = 0
		' With 5 source samples and 3 processed ones, i is 5 after the source loop. The reset
		' makes the writes here go to slots 0, 1 and 2.
		For Each sample As MeasureContext In context.ProcessedMeasuredValues.Samples
			' Create point data.
			Dim mixPoints As New Dictionary(Of String, PointData)
			' A processed sample without "Mix1" still gets its slot, with Age, Sex and Biomaterial
			' copied.
			If (sample.Points.ContainsKey("Mix1")) Then
				' Create channel data.
				Dim mixChannels As New Dictionary(Of String, ChannelData)
				If (sample.Points("Mix1").Channels.ContainsKey("Green")) Then
					Dim channel As New ChannelData
					If (context.ChannelsInfo.ContainsKey("Mix1")) Then
						If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
							' Processed sample channels also take their Info from the shared
							' ChannelsInfo table.
							channel.Info = context.ChannelsInfo("Mix1")("Green")
						End If
					End If
					If (sample.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
						channel.Ct = sample.Points("Mix1").Channels("Green").Values("Ct")
					End If
					If (sample.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
						channel.FluorescenceValues = sample.Points("Mix1").Channels("Green").Values("FluorescenceValues")
					End If
					If (sample.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
						channel.Threashold = sample.Points("Mix1").Channels("Green").Values("Threashold")
					End If
					mixChannels.Add("Green", channel)
				End If
				If (sample.Points("Mix1").Channels.ContainsKey("Yellow")) Then
					Dim channel As New ChannelData
					If (context.ChannelsInfo.ContainsKey("Mix1")) Then
						If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
							channel.Info = context.ChannelsInfo("Mix1")("Yellow")
						End If
					End If
					If (sample.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
						channel.Ct = sample.Points("Mix1").Channels("Yellow").Values("Ct")
					End If
					If (sample.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
						channel.FluorescenceValues = sample.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
					End If
					If (sample.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
						channel.Threashold = sample.Points("Mix1").Channels("Yellow").Values("Threashold")
					End If
					mixChannels.Add("Yellow", channel)
				End If
				Dim newValue As New PointData(mixChannels)
				newValue.MixName = "Mix1"
				mixPoints.Add("Mix1", newValue)
			End If
			' Slot i of processedRunResults.Samples matches entry i of
			' ProcessedMeasuredValues.Samples. Nothing links it to slot i of the source samples.
			processedRunResults.Samples(i) = New SampleMeasureData(mixPoints)
			processedRunResults.Samples(i).Age = sample.Age
			processedRunResults.Samples(i).Sex = sample.Sex
			' Biomaterial is converted again from the processed sample's own string, not reused
			' from the source sample, so the two sets can carry different values.
			If (sample.Biomaterial = "NotDetermined") Then
				processedRunResults.Samples(i).Biomaterial = E_Biomaterials.NotDetermined
			ElseIf (sample.Biomaterial = "Plasma_1") Then
				processedRunResults.Samples(i).Biomaterial = E_Biomaterials.Plasma_1
			ElseIf (sample.Biomaterial = "Plasma_0_2") Then
				processedRunResults.Samples(i).Biomaterial = E_Biomaterials.Plasma_0_2
			ElseIf (sample.Biomaterial = "Plasma") Then
				' Any other string leaves the processed sample's Biomaterial at its initial value,
				' as in the source loop.
				processedRunResults.Samples(i).Biomaterial = E_Biomaterials.Plasma
			End If
			' After this loop i equals the processed sample count, for example 3, which is why the
			' filtered loop resets it again.
			i += 1
		Next

		' Prepare filtered run results data.
		Dim filteredRunResults As New RunResultsData
		' The filtered values follow the same conversion rules as the source and processed
		' values.
		If (context.FilteredMeasuredValues.ReagentValues.ContainsKey("K1")) Then
			' The filtered K1 block reads only FilteredMeasuredValues. Its array length follows
			' the filtered list, independent of the source and processed sets.
			If (context.FilteredMeasuredValues.ReagentValues("K1") IsNot Nothing _
				AndAlso context.FilteredMeasuredValues.ReagentValues("K1").Count > 0) Then
				' With 2 filtered K1 entries this creates slots 0 and 1.
				filteredRunResults.Reagents.K1 = New MeasureData(context.FilteredMeasuredValues.ReagentValues("K1").Count - 1) {}
				' The filtered index is a fresh local starting at 0, unaffected by the processed
				' blocks before it.
				Dim index As Integer = 0
				For Each data As MeasureContext In context.FilteredMeasuredValues.ReagentValues("K1")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									' Filtered channels take Info from the same ChannelsInfo
									' entries as the other two sets.
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' Writes go to filteredRunResults. A block copied from another section must
					' change this target together with the FilteredMeasuredValues reads.
					filteredRunResults.Reagents.K1(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Filtered K2 follows the same guards. A missing filtered K2 list leaves
		' filteredRunResults.Reagents.K2 unassigned, even when the other sets have K2 data.
		If (context.FilteredMeasuredValues.ReagentValues.ContainsKey("K2")) Then
			If (context.FilteredMeasuredValues.ReagentValues("K2") IsNot Nothing _
				AndAlso context.FilteredMeasuredValues.ReagentValues("K2").Count > 0) Then
				' The filtered K2 array is sized from the filtered K2 list alone.
				filteredRunResults.Reagents.K2 = New MeasureData(context.FilteredMeasuredValues.ReagentValues("K2").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.FilteredMeasuredValues.ReagentValues("K2")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' Filtered K2 writes go to filteredRunResults.Reagents.K2.
					filteredRunResults.Reagents.K2(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Filtered K3 is optional like the rest; any of its three guards failing skips the block.
		If (context.FilteredMeasuredValues.ReagentValues.ContainsKey("K3")) Then
			If (context.FilteredMeasuredValues.ReagentValues("K3") IsNot Nothing _
				AndAlso context.FilteredMeasuredValues.ReagentValues("K3").Count > 0) Then
				' One slot is created per filtered K3 measurement.
				filteredRunResults.Reagents.K3 = New MeasureData(context.FilteredMeasuredValues.ReagentValues("K3").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.FilteredMeasuredValues.ReagentValues("K3")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' Filtered K3 slot k holds the k-th filtered K3 entry.
					filteredRunResults.Reagents.K3(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Filtered B1 follows the same handling as source and processed B1.
		If (context.FilteredMeasuredValues.ReagentValues.ContainsKey("B1")) Then
			If (context.FilteredMeasuredValues.ReagentValues("B1") IsNot Nothing _
				AndAlso context.FilteredMeasuredValues.ReagentValues("B1").Count > 0) Then
				' The filtered B1 length is taken from its own list only.
				filteredRunResults.Reagents.B1 = New MeasureData(context.FilteredMeasuredValues.ReagentValues("B1").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.FilteredMeasuredValues.ReagentValues("B1")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' Filtered B1 results are written to filteredRunResults.Reagents.B1.
					filteredRunResults.Reagents.B1(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Filtered B2 is read only when its key exists and its list is non-Nothing and non-empty.
		If (context.FilteredMeasuredValues.ReagentValues.ContainsKey("B2")) Then
			If (context.FilteredMeasuredValues.ReagentValues("B2") IsNot Nothing _
				AndAlso context.FilteredMeasuredValues.ReagentValues("B2").Count > 0) Then
				' With 3 filtered B2 entries this creates slots 0 to 2.
				filteredRunResults.Reagents.B2 = New MeasureData(context.FilteredMeasuredValues.ReagentValues("B2").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.FilteredMeasuredValues.ReagentValues("B2")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' Filtered B2 writes go to filteredRunResults.Reagents.B2.
					filteredRunResults.Reagents.B2(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Filtered B3 keeps only "Mix1" with its Green and Yellow channels, as in the other two
		' sets.
		If (context.FilteredMeasuredValues.ReagentValues.ContainsKey("B3")) Then
			If (context.FilteredMeasuredValues.ReagentValues("B3") IsNot Nothing _
				AndAlso context.FilteredMeasuredValues.ReagentValues("B3").Count > 0) Then
				' The filtered B3 array is sized from the filtered B3 list.
				filteredRunResults.Reagents.B3 = New MeasureData(context.FilteredMeasuredValues.ReagentValues("B3").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.FilteredMeasuredValues.ReagentValues("B3")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' Filtered B3 slot k holds the k-th filtered B3 entry.
					filteredRunResults.Reagents.B3(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Filtered Bminus follows the same optional handling.
		If (context.FilteredMeasuredValues.ReagentValues.ContainsKey("Bminus")) Then
			If (context.FilteredMeasuredValues.ReagentValues("Bminus") IsNot Nothing _
				AndAlso context.FilteredMeasuredValues.ReagentValues("Bminus").Count > 0) Then
				' One slot is created per filtered Bminus measurement.
				filteredRunResults.Reagents.Bminus = New MeasureData(context.FilteredMeasuredValues.ReagentValues("Bminus").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.FilteredMeasuredValues.ReagentValues("Bminus")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' Filtered Bminus results are written to filteredRunResults.Reagents.Bminus.
					filteredRunResults.Reagents.Bminus(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Filtered Kminus has the same three guards.
		If (context.FilteredMeasuredValues.ReagentValues.ContainsKey("Kminus")) Then
			If (context.FilteredMeasuredValues.ReagentValues("Kminus") IsNot Nothing _
				AndAlso context.FilteredMeasuredValues.ReagentValues("Kminus").Count > 0) Then
				' The filtered Kminus length is independent of any other reagent or data set.
				filteredRunResults.Reagents.Kminus = New MeasureData(context.FilteredMeasuredValues.ReagentValues("Kminus").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.FilteredMeasuredValues.ReagentValues("Kminus")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' Filtered Kminus writes go to filteredRunResults.Reagents.Kminus.
					filteredRunResults.Reagents.Kminus(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Filtered PC1 follows the same rules. An empty filtered PC1 list leaves Reagents.PC1
		' unassigned here.
		If (context.FilteredMeasuredValues.ReagentValues.ContainsKey("PC1")) Then
			If (context.FilteredMeasuredValues.ReagentValues("PC1") IsNot Nothing _
				AndAlso context.FilteredMeasuredValues.ReagentValues("PC1").Count > 0) Then
				' With 2 filtered PC1 entries this creates PC1(0) and PC1(1).
				filteredRunResults.Reagents.PC1 = New MeasureData(context.FilteredMeasuredValues.ReagentValues("PC1").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.FilteredMeasuredValues.ReagentValues("PC1")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' Filtered PC1 results go to filteredRunResults.Reagents.PC1.
					filteredRunResults.Reagents.PC1(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' Filtered PC2 is the last reagent of the last set. After it, all three RunResultsData
		' objects are fully built apart from the filtered samples.
		If (context.FilteredMeasuredValues.ReagentValues.ContainsKey("PC2")) Then
			If (context.FilteredMeasuredValues.ReagentValues("PC2") IsNot Nothing _
				AndAlso context.FilteredMeasuredValues.ReagentValues("PC2").Count > 0) Then
				' The filtered PC2 array is sized from the filtered PC2 list.
				filteredRunResults.Reagents.PC2 = New MeasureData(context.FilteredMeasuredValues.ReagentValues("PC2").Count - 1) {}
				Dim index As Integer = 0
				For Each data As MeasureContext In context.FilteredMeasuredValues.ReagentValues("PC2")
					' Create point data.
					Dim mixPoints As New Dictionary(Of String, PointData)
					If (data.Points.ContainsKey("Mix1")) Then
						' Create channel data.
						Dim mixChannels As New Dictionary(Of String, ChannelData)
						If (data.Points("Mix1").Channels.ContainsKey("Green")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Green")
								End If
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Green").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Green").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Green").Values("Threashold")
							End If
							mixChannels.Add("Green", channel)
						End If
						If (data.Points("Mix1").Channels.ContainsKey("Yellow")) Then
							Dim channel As New ChannelData
							If (context.ChannelsInfo.ContainsKey("Mix1")) Then
								If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
									channel.Info = context.ChannelsInfo("Mix1")("Yellow")
								End If
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
								channel.Ct = data.Points("Mix1").Channels("Yellow").Values("Ct")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
								channel.FluorescenceValues = data.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
							End If
							If (data.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
								channel.Threashold = data.Points("Mix1").Channels("Yellow").Values("Threashold")
							End If
							mixChannels.Add("Yellow", channel)
						End If
						Dim newValue As New PointData(mixChannels)
						newValue.MixName = "Mix1"
						mixPoints.Add("Mix1", newValue)
					End If
					' Filtered PC2 slot k holds the k-th filtered PC2 entry.
					filteredRunResults.Reagents.PC2(index) = New MeasureData(mixPoints)
					index += 1
				Next
			End If
		End If
		' The same precondition applies here: Samples must not be Nothing, and an empty list
		' gives a zero-length array.
		filteredRunResults.Samples = New SampleMeasureData(context.FilteredMeasuredValues.Samples.Count - 1) {}
		' Reset for the same reason as the processed loop; the filtered samples must start at
		' slot 0.
		i = 0
		' With 3 processed and 4 filtered samples, i is 3 after the processed loop. After the
		' reset the writes here go to slots 0 to 3.
		For Each sample As MeasureContext In context.FilteredMeasuredValues.Samples
			' Create point data.
			Dim mixPoints As New Dictionary(Of String, PointData)
			' A filtered sample without "Mix1" still gets its slot and its Age, Sex and
			' Biomaterial.
			If (sample.Points.ContainsKey("Mix1")) Then
				' Create channel data.
				Dim mixChannels As New Dictionary(Of String, ChannelData)
				If (sample.Points("Mix1").Channels.ContainsKey("Green")) Then
					Dim channel As New ChannelData
					If (context.ChannelsInfo.ContainsKey("Mix1")) Then
						If (context.ChannelsInfo("Mix1").ContainsKey("Green")) Then
							channel.Info = context.ChannelsInfo("Mix1")("Green")
						End If
					End If
					If (sample.Points("Mix1").Channels("Green").Values.ContainsKey("Ct")) Then
						channel.Ct = sample.Points("Mix1").Channels("Green").Values("Ct")
					End If
					If (sample.Points("Mix1").Channels("Green").Values.ContainsKey("FluorescenceValues")) Then
						channel.FluorescenceValues = sample.Points("Mix1").Channels("Green").Values("FluorescenceValues")
					End If
					If (sample.Points("Mix1").Channels("Green").Values.ContainsKey("Threashold")) Then
						channel.Threashold = sample.Points("Mix1").Channels("Green").Values("Threashold")
					End If
					mixChannels.Add("Green", channel)
				End If
				If (sample.Points("Mix1").Channels.ContainsKey("Yellow")) Then
					Dim channel As New ChannelData
					If (context.ChannelsInfo.ContainsKey("Mix1")) Then
						If (context.ChannelsInfo("Mix1").ContainsKey("Yellow")) Then
							channel.Info = context.ChannelsInfo("Mix1")("Yellow")
						End If
					End If
					If (sample.Points("Mix1").Channels("Yellow").Values.ContainsKey("Ct")) Then
						channel.Ct = sample.Points("Mix1").Channels("Yellow").Values("Ct")
					End If
					If (sample.Points("Mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues")) Then
						channel.FluorescenceValues = sample.Points("Mix1").Channels("Yellow").Values("FluorescenceValues")
					End If
					If (sample.Points("Mix1").Channels("Yellow").Values.ContainsKey("Threashold")) Then
						channel.Threashold = sample.Points("Mix1").Channels("Yellow").Values("Threashold")
					End If
					mixChannels.Add("Yellow", channel)
				End If
				Dim newValue As New PointData(mixChannels)
				newValue.MixName = "Mix1"
				mixPoints.Add("Mix1", newValue)
			End If
			' Slot i of the filtered samples matches entry i of FilteredMeasuredValues.Samples
			' only. The filtered and source lists are not matched up here.
			filteredRunResults.Samples(i) = New SampleMeasureData(mixPoints)
			filteredRunResults.Samples(i).Age = sample.Age
			filteredRunResults.Samples(i).Sex = sample.Sex
			' The filtered sample's Biomaterial is mapped from its own string with the same four
			' exact matches.
			If (sample.Biomaterial = "NotDetermined") Then
				filteredRunResults.Samples(i).Biomaterial = E_Biomaterials.NotDetermined
			ElseIf (sample.Biomaterial = "Plasma_1") Then
				filteredRunResults.Samples(i).Biomaterial = E_Biomaterials.Plasma_1
			ElseIf (sample.Biomaterial = "Plasma_0_2") Then
				filteredRunResults.Samples(i).Biomaterial = E_Biomaterials.Plasma_0_2
			ElseIf (sample.Biomaterial = "Plasma") Then
				filteredRunResults.Samples(i).Biomaterial = E_Biomaterials.Plasma
			End If
			' After this loop i equals the filtered sample count. The result loop below reassigns
			' it from 0.
			i += 1
		Next

		' The three data sets go to ExecuteCalculate in a fixed order: source, processed,
		' filtered. They are passed by position, so swapping two of them still compiles but
		' feeds the wrong data to the calculation. Everything below reads endRes without a
		' Nothing check on AdditionalResults, Mixes.Mix1.Channels.Green/Yellow or Graphs, so
		' ExecuteCalculate must always fill those.
		Dim endRes As EndResultsData = ExecuteCalculate(serie, sourceRunResults, processedRunResults, filteredRunResults)

		' Prepare result context.
		Dim resContext As New CalculationLib.ResultContext
		' RunComment1 and RunComment2 are exposed as ErrorMessage1 and ErrorMessage2; the
		' names differ between the internal and external models.
		resContext.RunStatus = endRes.RunStatus
		' ErrorMessage1 and ErrorMessage2 are assigned even when the run comments are Nothing, so
		' the context receives whatever ExecuteCalculate left in them.
		resContext.ErrorMessage1 = endRes.RunComment1
		resContext.ErrorMessage2 = endRes.RunComment2
		' A reagent key appears in ReagentResults only when ExecuteCalculate returned an array
		' for it, so consumers must test ContainsKey. An empty array still adds the key, with
		' an empty list.
		If (endRes.Reagents.K1 IsNot Nothing) Then
			' The list is created only inside the Nothing test, so an absent K1 result adds no
			' "K1" key at all, rather than a key with an empty list.
			Dim endResults As New List(Of CalculationLib.EndResult)
			' The list is registered before it is filled. It is the same List object, so the
			' results appended in the loop show up under this key.
			resContext.ReagentResults.Add("K1", endResults)
			If (endRes.Reagents.K1 IsNot Nothing) Then
				' Each EndResultData in the array must be non-Nothing and carry AdditionalResults,
				' because res.AdditionalResults is read below without a check.
				For Each res As EndResultData In endRes.Reagents.K1
					Dim newEndResult As New CalculationLib.EndResult
					' Adding before filling keeps the list order equal to the array order: result
					' k of endRes.Reagents.K1 becomes entry k of ReagentResults("K1").
					endResults.Add(newEndResult)
					' ResME and ResCopies are only written when they are not Nothing, so
					' consumers of TestResults must allow either key to be missing. The
					' ContainsKey check covers an EndResult that already carries the key,
					' where Add would throw on the duplicate.
					If (res.ResME IsNot Nothing) Then
						If (newEndResult.TestResults.ContainsKey("ResME")) Then
							newEndResult.TestResults("ResME") = res.ResME
						Else
							' TestResults is used straight after New, so the EndResult constructor
							' must create it. The same holds for AdditionalResults and
							' AdditionalMixResults.
							newEndResult.TestResults.Add("ResME", res.ResME)
						End If
					End If
					If (res.ResCopies IsNot Nothing) Then
						If (newEndResult.TestResults.ContainsKey("ResCopies")) Then
							newEndResult.TestResults("ResCopies") = res.ResCopies
						Else
							' With ResME set and ResCopies Nothing, TestResults ends up holding
							' only "ResME". With both Nothing it gets neither key from here.
							newEndResult.TestResults.Add("ResCopies", res.ResCopies)
						End If
					End If
					' cDNA_HCV and cDNA_IC are written unconditionally, even when the value is
					' Nothing. These two keys are therefore always present in
					' AdditionalResults.
					If (newEndResult.AdditionalResults.ContainsKey("cDNA_HCV")) Then
						newEndResult.AdditionalResults("cDNA_HCV") = res.AdditionalResults.cDNA_HCV
					Else
						' cDNA_HCV is read from res.AdditionalResults on every result. If
						' AdditionalResults were Nothing, this line would raise
						' NullReferenceException.
						newEndResult.AdditionalResults.Add("cDNA_HCV", res.AdditionalResults.cDNA_HCV)
					End If
					If (newEndResult.AdditionalResults.ContainsKey("cDNA_IC")) Then
						newEndResult.AdditionalResults("cDNA_IC") = res.AdditionalResults.cDNA_IC
					Else
						' cDNA_IC uses the same update-or-add pattern as cDNA_HCV, so both keys
						' end up in AdditionalResults together.
						newEndResult.AdditionalResults.Add("cDNA_IC", res.AdditionalResults.cDNA_IC)
					End If
					' Every result gets a Mix1 entry with Green and Yellow Ct, whether or not
					' that channel was in the input. So
					' res.AdditionalResults.Mixes.Mix1.Channels and both channels must be
					' non-Nothing for every result returned.
					Dim mixResult As New CalculationLib.AdditionalResultForMix
					' A fresh EndResult receives "Mix1" once per result, so this Add meets no
					' duplicate.
					newEndResult.AdditionalMixResults.Add("Mix1", mixResult)
					Dim channelRes As New CalculationLib.AdditionalResultForChannel
					mixResult.ChannelResults.Add("Green", channelRes)
					If (channelRes.Results.ContainsKey("Ct")) Then
						channelRes.Results("Ct") = res.AdditionalResults.Mixes.Mix1.Channels.Green.Ct
					Else
						' Green.Ct is read from this result's own Mix1 Green channel. These
						' per-result Ct values are separate from the run-level calibration values
						' stored near the end of this method.
						channelRes.Results.Add("Ct", res.AdditionalResults.Mixes.Mix1.Channels.Green.Ct)
					End If
					' Yellow needs its own AdditionalResultForChannel. If the Green object
					' were reused, both channel keys would point to one object, and the Yellow
					' Ct would overwrite the Green one through the ContainsKey branch.
					channelRes = New CalculationLib.AdditionalResultForChannel
					' "Yellow" is the second key in this mix's ChannelResults, after "Green", so
					' this Add cannot collide.
					mixResult.ChannelResults.Add("Yellow", channelRes)
					If (channelRes.Results.ContainsKey("Ct")) Then
						channelRes.Results("Ct") = res.AdditionalResults.Mixes.Mix1.Channels.Yellow.Ct
					Else
						' For a K1 array of two results, ReagentResults("K1") ends up with two
						' EndResult entries, each with a "Mix1" mix whose "Green" and "Yellow"
						' channel results carry a "Ct" value.
						channelRes.Results.Add("Ct", res.AdditionalResults.Mixes.Mix1.Channels.Yellow.Ct)
					End If
				Next
			End If
		End If
		' Same mapping as K1: ResME and ResCopies are optional, cDNA keys are always written,
		' and Ct is given per channel under "Mix1".
		If (endRes.Reagents.K2 IsNot Nothing) Then
			' Each reagent block adds a different key to ReagentResults, and resContext is new, so
			' no Add here can meet a duplicate from another block.
			Dim endResults As New List(Of CalculationLib.EndResult)
			resContext.ReagentResults.Add("K2", endResults)
			If (endRes.Reagents.K2 IsNot Nothing) Then
				' Each K2 result must be non-Nothing with its AdditionalResults and Mix1 channels
				' filled, as for K1.
				For Each res As EndResultData In endRes.Reagents.K2
					Dim newEndResult As New CalculationLib.EndResult
					' Appending before filling keeps ReagentResults("K2") in the same order as
					' endRes.Reagents.K2.
					endResults.Add(newEndResult)
					If (res.ResME IsNot Nothing) Then
						If (newEndResult.TestResults.ContainsKey("ResME")) Then
							newEndResult.TestResults("ResME") = res.ResME
						Else
							newEndResult.TestResults.Add("ResME", res.ResME)
						End If
					End If
					If (res.ResCopies IsNot Nothing) Then
						If (newEndResult.TestResults.ContainsKey("ResCopies")) Then
							newEndResult.TestResults("ResCopies") = res.ResCopies
						Else
							newEndResult.TestResults.Add("ResCopies", res.ResCopies)
						End If
					End If
					If (newEndResult.AdditionalResults.ContainsKey("cDNA_HCV")) Then
						newEndResult.AdditionalResults("cDNA_HCV") = res.AdditionalResults.cDNA_HCV
					Else
						newEndResult.AdditionalResults.Add("cDNA_HCV", res.AdditionalResults.cDNA_HCV)
					End If
					If (newEndResult.AdditionalResults.ContainsKey("cDNA_IC")) Then
						newEndResult.AdditionalResults("cDNA_IC") = res.AdditionalResults.cDNA_IC
					Else
						newEndResult.AdditionalResults.Add("cDNA_IC", res.AdditionalResults.cDNA_IC)
					End If
					' The "Mix1" entry with Green and Yellow Ct is written for each K2 result,
					' whether or not the K2 input had those channels.
					Dim mixResult As New CalculationLib.AdditionalResultForMix
					newEndResult.AdditionalMixResults.Add("Mix1", mixResult)
					Dim channelRes As New CalculationLib.AdditionalResultForChannel
					mixResult.ChannelResults.Add("Green", channelRes)
					If (channelRes.Results.ContainsKey("Ct")) Then
						channelRes.Results("Ct") = res.AdditionalResults.Mixes.Mix1.Channels.Green.Ct
					Else
						channelRes.Results.Add("Ct", res.AdditionalResults.Mixes.Mix1.Channels.Green.Ct)
					End If
					' A new channel object for Yellow keeps the Yellow Ct apart from the Green Ct
					' just written.
					channelRes = New CalculationLib.AdditionalResultForChannel
					mixResult.ChannelResults.Add("Yellow", channelRes)
					If (channelRes.Results.ContainsKey("Ct")) Then
						channelRes.Results("Ct") = res.AdditionalResults.Mixes.Mix1.Channels.Yellow.Ct
					Else
						channelRes.Results.Add("Ct", res.AdditionalResults.Mixes.Mix1.Channels.Yellow.Ct)
					End If
				Next
			End If
		End If
		' Same mapping as K1.
		If (endRes.Reagents.K3 IsNot Nothing) Then
			' K3 results follow the same mapping. With endRes.Reagents.K3 Nothing, no "K3" key
			' appears in ReagentResults.
			Dim endResults As New List(Of CalculationLib.EndResult)
			resContext.ReagentResults.Add("K3", endResults)
			If (endRes.Reagents.K3 IsNot Nothing) Then
				' An empty K3 array runs no passes here, but the "K3" key was already added with
				' an empty list.
				For Each res As EndResultData In endRes.Reagents.K3
					Dim newEndResult As New CalculationLib.EndResult
					' Entry k of ReagentResults("K3") is the EndResult built from
					' endRes.Reagents.K3(k).
					endResults.Add(newEndResult)
					If (res.ResME IsNot Nothing) Then
						If (newEndResult.TestResults.ContainsKey("ResME")) Then
							newEndResult.TestResults("ResME") = res.ResME
						Else
							newEndResult.TestResults.Add("ResME", res.ResME)
						End If
					End If
					If (res.ResCopies IsNot Nothing) Then
						If (newEndResult.TestResults.ContainsKey("ResCopies")) Then
							newEndResult.TestResults("ResCopies") = res.ResCopies
						Else
							newEndResult.TestResults.Add("ResCopies", res.ResCopies)
						End If
					End If
					If (newEndResult.AdditionalResults.ContainsKey("cDNA_HCV")) Then
						newEndResult.AdditionalResults("cDNA_HCV") = res.AdditionalResults.cDNA_HCV
					Else
						newEndResult.AdditionalResults.Add("cDNA_HCV", res.AdditionalResults.cDNA_HCV)
					End If
					If (newEndResult.AdditionalResults.ContainsKey("cDNA_IC")) Then
						newEndResult.AdditionalResults("cDNA_IC") = res.AdditionalResults.cDNA_IC
					Else
						newEndResult.AdditionalResults.Add("cDNA_IC", res.AdditionalResults.cDNA_IC)
					End If
					' Every K3 result gets its own AdditionalResultForMix, so the mixes of two
					' results never share channel data.
					Dim mixResult As New CalculationLib.AdditionalResultForMix
					newEndResult.AdditionalMixResults.Add("Mix1", mixResult)
					Dim channelRes As New CalculationLib.AdditionalResultForChannel
					mixResult.ChannelResults.Add("Green", channelRes)
					If (channelRes.Results.ContainsKey("Ct")) Then
						channelRes.Results("Ct") = res.AdditionalResults.Mixes.Mix1.Channels.Green.Ct
					Else
						channelRes.Results.Add("Ct", res.AdditionalResults.Mixes.Mix1.Channels.Green.Ct)
					End If
					channelRes = New CalculationLib.AdditionalResultForChannel
					mixResult.ChannelResults.Add("Yellow", channelRes)
					If (channelRes.Results.ContainsKey("Ct")) Then
						channelRes.Results("Ct") = res.AdditionalResults.Mixes.Mix1.Channels.Yellow.Ct
					Else
						channelRes.Results.Add("Ct", res.AdditionalResults.Mixes.Mix1.Channels.Yellow.Ct)
					End If
				Next
			End If
		End If
		' Same mapping as K1.
		If (endRes.Reagents.B1 IsNot Nothing) Then
			' B1 results are mapped the same way. The "B1" key is added only when the B1 array is
			' non-Nothing.
			Dim endResults As New List(Of CalculationLib.EndResult)
			resContext.ReagentResults.Add("B1", endResults)
			If (endRes.Reagents.B1 IsNot Nothing) Then
				' Each B1 result must carry AdditionalResults with Mixes.Mix1.Channels filled,
				' because they are read below without checks.
				For Each res As EndResultData In endRes.Reagents.B1
					Dim newEndResult As New CalculationLib.EndResult
					endResults.Add(newEndResult)
					If (res.ResME IsNot Nothing) Then
						If (newEndResult.TestResults.ContainsKey("ResME")) Then
							newEndResult.TestResults("ResME") = res.ResME
						Else
							newEndResult.TestResults.Add("ResME", res.ResME)
						End If
					End If
					If (res.ResCopies IsNot Nothing) Then
						If (newEndResult.TestResults.ContainsKey("ResCopies")) Then
							newEndResult.TestResults("ResCopies") = res.ResCopies
						Else
							newEndResult.TestResults.Add("ResCopies", res.ResCopies)
						End If
					End If
					If (newEndResult.AdditionalResults.ContainsKey("cDNA_HCV")) Then
						newEndResult.AdditionalResults("cDNA_HCV") = res.AdditionalResults.cDNA_HCV
					Else
						newEndResult.AdditionalResults.Add("cDNA_HCV", res.AdditionalResults.cDNA_HCV)
					End If
					If (newEndResult.AdditionalResults.ContainsKey("cDNA_IC")) Then
						newEndResult.AdditionalResults("cDNA_IC") = res.AdditionalResults.cDNA_IC
					Else
						newEndResult.AdditionalResults.Add("cDNA_IC", res.AdditionalResults.cDNA_IC)
					End If
					' The B1 result's "Mix1" entry is built fresh on each pass, with Green and
					' Yellow Ct taken from that result.
					Dim mixResult As New CalculationLib.AdditionalResultForMix
					newEndResult.AdditionalMixResults.Add("Mix1", mixResult)
					Dim channelRes As New CalculationLib.AdditionalResultForChannel
					mixResult.ChannelResults.Add("Green", channelRes)
					If (channelRes.Results.ContainsKey("Ct")) Then
						channelRes.Results("Ct") = res.AdditionalResults.Mixes.Mix1.Channels.Green.Ct
					Else
						channelRes.Results.Add("Ct", res.AdditionalResults.Mixes.Mix1.Channels.Green.Ct)
					End If
					channelRes = New CalculationLib.AdditionalResultForChannel
					mixResult.ChannelResults.Add("Yellow", channelRes)
					If (channelRes.Results.ContainsKey("Ct")) Then
						channelRes.Results("Ct") = res.AdditionalResults.Mixes.Mix1.Channels.Yellow.Ct
					Else
						channelRes.Results.Add("Ct", res.AdditionalResults.Mixes.Mix1.Channels.Yellow.Ct)
					End If
				Next
			End If
		End If
		' Same mapping as K1.
		If (endRes.Reagents.B2 IsNot Nothing) Then
			' B2 results follow the same mapping: optional ResME and ResCopies, cDNA keys always
			' written.
			Dim endResults As New List(Of CalculationLib.EndResult)
			resContext.ReagentResults.Add("B2", endResults)
			If (endRes.Reagents.B2 IsNot Nothing) Then
				' Each pass reads one B2 result. The array order decides the list order under
				' "B2".
				For Each res As EndResultData In endRes.Reagents.B2
					Dim newEndResult As New CalculationLib.EndResult
					endResults.Add(newEndResult)
					If (res.ResME IsNot Nothing) Then
						If (newEndResult.TestResults.ContainsKey("ResME")) Then
							newEndResult.TestResults("ResME") = res.ResME
						Else
							newEndResult.TestResults.Add("ResME", res.ResME)
						End If
					End If
					If (res.ResCopies IsNot Nothing) Then
						If (newEndResult.TestResults.ContainsKey("ResCopies")) Then
							newEndResult.TestResults("ResCopies") = res.ResCopies
						Else
							newEndResult.TestResults.Add("ResCopies", res.ResCopies)
						End If
					End If
					If (newEndResult.AdditionalResults.ContainsKey("cDNA_HCV")) Then
						newEndResult.AdditionalResults("cDNA_HCV") = res.AdditionalResults.cDNA_HCV
					Else
						newEndResult.AdditionalResults.Add("cDNA_HCV", res.AdditionalResults.cDNA_HCV)
					End If
					If (newEndResult.AdditionalResults.ContainsKey("cDNA_IC")) Then
						newEndResult.AdditionalResults("cDNA_IC") = res.AdditionalResults.cDNA_IC
					Else
						newEndResult.AdditionalResults.Add("cDNA_IC", res.AdditionalResults.cDNA_IC)
					End If
					' Each B2 result receives "Mix1" with both channel Ct values, even if one of
					' them is Nothing.
					Dim mixResult As New CalculationLib.AdditionalResultForMix
					newEndResult.AdditionalMixResults.Add("Mix1", mixResult)
					Dim channelRes As New CalculationLib.AdditionalResultForChannel
					mixResult.ChannelResults.Add("Green", channelRes)
					If (channelRes.Results.ContainsKey("Ct")) Then
						channelRes.Results("Ct") = res.AdditionalResults.Mixes.Mix1.Channels.Green.Ct
					Else
						channelRes.Results.Add("Ct", res.AdditionalResults.Mixes.Mix1.Channels.Green.Ct)
					End If
					channelRes = New CalculationLib.AdditionalResultForChannel
					mixResult.ChannelResults.Add("Yellow", channelRes)
					If (channelRes.Results.ContainsKey("Ct")) Then
						channelRes.Results("Ct") = res.AdditionalResults.Mixes.Mix1.Channels.Yellow.Ct
					Else
						channelRes.Results.Add("Ct", res.AdditionalResults.Mixes.Mix1.Channels.Yellow.Ct)
					End If
				Next
			End If
		End If
		' Same mapping as K1.
		If (endRes.Reagents.B3 IsNot Nothing) Then
			' B3 results are mapped only when ExecuteCalculate returned a B3 array.
			Dim endResults As New List(Of CalculationLib.EndResult)
			resContext.ReagentResults.Add("B3", endResults)
			If (endRes.Reagents.B3 IsNot Nothing) Then
				' With 3 B3 results, ReagentResults("B3") holds 3 EndResult entries in array
				' order.
				For Each res As EndResultData In endRes.Reagents.B3
					Dim newEndResult As New CalculationLib.EndResult
					endResults.Add(newEndResult)
					If (res.ResME IsNot Nothing) Then
						If (newEndResult.TestResults.ContainsKey("ResME")) Then
							newEndResult.TestResults("ResME") = res.ResME
						Else
							newEndResult.TestResults.Add("ResME", res.ResME)
						End If
					End If
					If (res.ResCopies IsNot Nothing) Then
						If (newEndResult.TestResults.ContainsKey("ResCopies")) Then
							newEndResult.TestResults("ResCopies") = res.ResCopies
						Else
							newEndResult.TestResults.Add("ResCopies", res.ResCopies)
						End If
					End If
					If (newEndResult.AdditionalResults.ContainsKey("cDNA_HCV")) Then
						newEndResult.AdditionalResults("cDNA_HCV") = res.AdditionalResults.cDNA_HCV
					Else
						newEndResult.AdditionalResults.Add("cDNA_HCV", res.AdditionalResults.cDNA_HCV)
					End If
					If (newEndResult.AdditionalResults.ContainsKey("cDNA_IC")) Then
						newEndResult.AdditionalResults("cDNA_IC") = res.AdditionalResults.cDNA_IC
					Else
						newEndResult.AdditionalResults.Add("cDNA_IC", res.AdditionalResults.cDNA_IC)
					End If
					' The B3 result's mix entry is keyed "Mix1", the only mix name used in the
					' per-result mapping.
					Dim mixResult As New CalculationLib.AdditionalResultForMix
					newEndResult.AdditionalMixResults.Add("Mix1", mixResult)
					Dim channelRes As New CalculationLib.AdditionalResultForChannel
					mixResult.ChannelResults.Add("Green", channelRes)
					If (channelRes.Results.ContainsKey("Ct")) Then
						channelRes.Results("Ct") = res.AdditionalResults.Mixes.Mix1.Channels.Green.Ct
					Else
						channelRes.Results.Add("Ct", res.AdditionalResults.Mixes.Mix1.Channels.Green.Ct)
					End If
					channelRes = New CalculationLib.AdditionalResultForChannel
					mixResult.ChannelResults.Add("Yellow", channelRes)
					If (channelRes.Results.ContainsKey("Ct")) Then
						channelRes.Results("Ct") = res.AdditionalResults.Mixes.Mix1.Channels.Yellow.Ct
					Else
						channelRes.Results.Add("Ct", res.AdditionalResults.Mixes.Mix1.Channels.Yellow.Ct)
					End If
				Next
			End If
		End If
		' Same mapping as K1.
		If (endRes.Reagents.Bminus IsNot Nothing) Then
			' Bminus results follow the K1 mapping under the key "Bminus".
			Dim endResults As New List(Of CalculationLib.EndResult)
			resContext.ReagentResults.Add("Bminus", endResults)
			If (endRes.Reagents.Bminus IsNot Nothing) Then
				' Each Bminus result must be non-Nothing with its AdditionalResults and Mix1
				' channels set.
				For Each res As EndResultData In endRes.Reagents.Bminus
					Dim newEndResult As New CalculationLib.EndResult
					endResults.Add(newEndResult)
					If (res.ResME IsNot Nothing) Then
						If (newEndResult.TestResults.ContainsKey("ResME")) Then
							newEndResult.TestResults("ResME") = res.ResME
						Else
							newEndResult.TestResults.Add("ResME", res.ResME)
						End If
					End If
					If (res.ResCopies IsNot Nothing) Then
						If (newEndResult.TestResults.ContainsKey("ResCopies")) Then
							newEndResult.TestResults("ResCopies") = res.ResCopies
						Else
							newEndResult.TestResults.Add("ResCopies", res.ResCopies)
						End If
					End If
					If (newEndResult.AdditionalResults.ContainsKey("cDNA_HCV")) Then
						newEndResult.AdditionalResults("cDNA_HCV") = res.AdditionalResults.cDNA_HCV
					Else
						newEndResult.AdditionalResults.Add("cDNA_HCV", res.AdditionalResults.cDNA_HCV)
					End If
					If (newEndResult.AdditionalResults.ContainsKey("cDNA_IC")) Then
						newEndResult.AdditionalResults("cDNA_IC") = res.AdditionalResults.cDNA_IC
					Else
						newEndResult.AdditionalResults.Add("cDNA_IC", res.AdditionalResults.cDNA_IC)
					End If
					' A fresh mix and channel objects are made per Bminus result, so no result
					' shares its Ct entries with another.
					Dim mixResult As New CalculationLib.AdditionalResultForMix
					newEndResult.AdditionalMixResults.Add("Mix1", mixResult)
					Dim channelRes As New CalculationLib.AdditionalResultForChannel
					mixResult.ChannelResults.Add("Green", channelRes)
					If (channelRes.Results.ContainsKey("Ct")) Then
						channelRes.Results("Ct") = res.AdditionalResults.Mixes.Mix1.Channels.Green.Ct
					Else
						channelRes.Results.Add("Ct", res.AdditionalResults.Mixes.Mix1.Channels.Green.Ct)
					End If
					channelRes = New CalculationLib.AdditionalResultForChannel
					mixResult.ChannelResults.Add("Yellow", channelRes)
					If (channelRes.Results.ContainsKey("Ct")) Then
						channelRes.Results("Ct") = res.AdditionalResults.Mixes.Mix1.Channels.Yellow.Ct
					Else
						channelRes.Results.Add("Ct", res.AdditionalResults.Mixes.Mix1.Channels.Yellow.Ct)
					End If
				Next
			End If
		End If
		' Same mapping as K1.
		If (endRes.Reagents.Kminus IsNot Nothing) Then
			' Kminus results are mapped under "Kminus" only when ExecuteCalculate returned that
			' array.
			Dim endResults As New List(Of CalculationLib.EndResult)
			resContext.ReagentResults.Add("Kminus", endResults)
			If (endRes.Reagents.Kminus IsNot Nothing) Then
				' Kminus entries keep the array order in ReagentResults("Kminus").
				For Each res As EndResultData In endRes.Reagents.Kminus
					Dim newEndResult As New CalculationLib.EndResult
					endResults.Add(newEndResult)
					If (res.ResME IsNot Nothing) Then
						If (newEndResult.TestResults.ContainsKey("ResME")) Then
							newEndResult.TestResults("ResME") = res.ResME
						Else
							newEndResult.TestResults.Add("ResME", res.ResME)
						End If
					End If
					If (res.ResCopies IsNot Nothing) Then
						If (newEndResult.TestResults.ContainsKey("ResCopies")) Then
							newEndResult.TestResults("ResCopies") = res.ResCopies
						Else
							newEndResult.TestResults.Add("ResCopies", res.ResCopies)
						End If
					End If
					If (newEndResult.AdditionalResults.ContainsKey("cDNA_HCV")) Then
						newEndResult.AdditionalResults("cDNA_HCV") = res.AdditionalResults.cDNA_HCV
					Else
						newEndResult.AdditionalResults.Add("cDNA_HCV", res.AdditionalResults.cDNA_HCV)
					End If
					If (newEndResult.AdditionalResults.ContainsKey("cDNA_IC")) Then
						newEndResult.AdditionalResults("cDNA_IC") = res.AdditionalResults.cDNA_IC
					Else
						newEndResult.AdditionalResults.Add("cDNA_IC", res.AdditionalResults.cDNA_IC)
					End If
					' Each Kminus result gets its own "Mix1" entry holding Green and Yellow Ct.
					Dim mixResult As New CalculationLib.AdditionalResultForMix
					newEndResult.AdditionalMixResults.Add("Mix1", mixResult)
					Dim channelRes As New CalculationLib.AdditionalResultForChannel
					mixResult.ChannelResults.Add("Green", channelRes)
					If (channelRes.Results.ContainsKey("Ct")) Then
						channelRes.Results("Ct") = res.AdditionalResults.Mixes.Mix1.Channels.Green.Ct
					Else
						channelRes.Results.Add("Ct", res.AdditionalResults.Mixes.Mix1.Channels.Green.Ct)
					End If
					channelRes = New CalculationLib.AdditionalResultForChannel
					mixResult.ChannelResults.Add("Yellow", channelRes)
					If (channelRes.Results.ContainsKey("Ct")) Then
						channelRes.Results("Ct") = res.AdditionalResults.Mixes.Mix1.Channels.Yellow.Ct
					Else
						channelRes.Results.Add("Ct", res.AdditionalResults.Mixes.Mix1.Channels.Yellow.Ct)
					End If
				Next
			End If
		End If
		' Same mapping as K1.
		If (endRes.Reagents.PC1 IsNot Nothing) Then
			' PC1 results follow the same mapping under "PC1".
			Dim endResults As New List(Of CalculationLib.EndResult)
			resContext.ReagentResults.Add("PC1", endResults)
			If (endRes.Reagents.PC1 IsNot Nothing) Then
				' Each PC1 result must carry AdditionalResults with its Mix1 Green and Yellow
				' channels filled.
				For Each res As EndResultData In endRes.Reagents.PC1
					Dim newEndResult As New CalculationLib.EndResult
					endResults.Add(newEndResult)
					If (res.ResME IsNot Nothing) Then
						If (newEndResult.TestResults.ContainsKey("ResME")) Then
							newEndResult.TestResults("ResME") = res.ResME
						Else
							newEndResult.TestResults.Add("ResME", res.ResME)
						End If
					End If
					If (res.ResCopies IsNot Nothing) Then
						If (newEndResult.TestResults.ContainsKey("ResCopies")) Then
							newEndResult.TestResults("ResCopies") = res.ResCopies
						Else
							newEndResult.TestResults.Add("ResCopies", res.ResCopies)
						End If
					End If
					If (newEndResult.AdditionalResults.ContainsKey("cDNA_HCV")) Then
						newEndResult.AdditionalResults("cDNA_HCV") = res.AdditionalResults.cDNA_HCV
					Else
						newEndResult.AdditionalResults.Add("cDNA_HCV", res.AdditionalResults.cDNA_HCV)
					End If
					If (newEndResult.AdditionalResults.ContainsKey("cDNA_IC")) Then
						newEndResult.AdditionalResults("cDNA_IC") = res.AdditionalResults.cDNA_IC
					Else
						newEndResult.AdditionalResults.Add("cDNA_IC", res.AdditionalResults.cDNA_IC)
					End If
					' The PC1 result's mix entry carries one Ct per channel from that result.
					Dim mixResult As New CalculationLib.AdditionalResultForMix
					newEndResult.AdditionalMixResults.Add("Mix1", mixResult)
					Dim channelRes As New CalculationLib.AdditionalResultForChannel
					mixResult.ChannelResults.Add("Green", channelRes)
					If (channelRes.Results.ContainsKey("Ct")) Then
						channelRes.Results("Ct") = res.AdditionalResults.Mixes.Mix1.Channels.Green.Ct
					Else
						channelRes.Results.Add("Ct", res.AdditionalResults.Mixes.Mix1.Channels.Green.Ct)
					End If
					channelRes = New CalculationLib.AdditionalResultForChannel
					mixResult.ChannelResults.Add("Yellow", channelRes)
					If (channelRes.Results.ContainsKey("Ct")) Then
						channelRes.Results("Ct") = res.AdditionalResults.Mixes.Mix1.Channels.Yellow.Ct
					Else
						channelRes.Results.Add("Ct", res.AdditionalResults.Mixes.Mix1.Channels.Yellow.Ct)
					End If
				Next
			End If
		End If
		' Same mapping as K1.
		If (endRes.Reagents.PC2 IsNot Nothing) Then
			' PC2 is the last reagent mapped. After it, ReagentResults holds one key per reagent
			' array that ExecuteCalculate returned.
			Dim endResults As New List(Of CalculationLib.EndResult)
			resContext.ReagentResults.Add("PC2", endResults)
			If (endRes.Reagents.PC2 IsNot Nothing) Then
				' With 2 PC2 results, ReagentResults("PC2") gets 2 entries in array order.
				For Each res As EndResultData In endRes.Reagents.PC2
					Dim newEndResult As New CalculationLib.EndResult
					endResults.Add(newEndResult)
					If (res.ResME IsNot Nothing) Then
						If (newEndResult.TestResults.ContainsKey("ResME")) Then
							newEndResult.TestResults("ResME") = res.ResME
						Else
							newEndResult.TestResults.Add("ResME", res.ResME)
						End If
					End If
					If (res.ResCopies IsNot Nothing) Then
						If (newEndResult.TestResults.ContainsKey("ResCopies")) Then
							newEndResult.TestResults("ResCopies") = res.ResCopies
						Else
							newEndResult.TestResults.Add("ResCopies", res.ResCopies)
						End If
					End If
					If (newEndResult.AdditionalResults.ContainsKey("cDNA_HCV")) Then
						newEndResult.AdditionalResults("cDNA_HCV") = res.AdditionalResults.cDNA_HCV
					Else
						newEndResult.AdditionalResults.Add("cDNA_HCV", res.AdditionalResults.cDNA_HCV)
					End If
					If (newEndResult.AdditionalResults.ContainsKey("cDNA_IC")) Then
						newEndResult.AdditionalResults("cDNA_IC") = res.AdditionalResults.cDNA_IC
					Else
						newEndResult.AdditionalResults.Add("cDNA_IC", res.AdditionalResults.cDNA_IC)
					End If
					' Each PC2 result receives its own "Mix1" entry with separate Green and Yellow
					' channel objects.
					Dim mixResult As New CalculationLib.AdditionalResultForMix
					newEndResult.AdditionalMixResults.Add("Mix1", mixResult)
					Dim channelRes As New CalculationLib.AdditionalResultForChannel
					mixResult.ChannelResults.Add("Green", channelRes)
					If (channelRes.Results.ContainsKey("Ct")) Then
						channelRes.Results("Ct") = res.AdditionalResults.Mixes.Mix1.Channels.Green.Ct
					Else
						channelRes.Results.Add("Ct", res.AdditionalResults.Mixes.Mix1.Channels.Green.Ct)
					End If
					channelRes = New CalculationLib.AdditionalResultForChannel
					mixResult.ChannelResults.Add("Yellow", channelRes)
					If (channelRes.Results.ContainsKey("Ct")) Then
						channelRes.Results("Ct") = res.AdditionalResults.Mixes.Mix1.Channels.Yellow.Ct
					Else
						channelRes.Results.Add("Ct", res.AdditionalResults.Mixes.Mix1.Channels.Yellow.Ct)
					End If
				Next
			End If
		End If
		' Sample results are appended in the order of endRes.Samples, so SamplesResults(i)
		' corresponds to endRes.Samples(i).
		If (endRes.Samples IsNot Nothing) Then
			' i is reused as the loop counter here, and the value left by the sample loops is
			' discarded.
			For i = 0 To (endRes.Samples.Length - 1)
				' For i = 0 To Length - 1 makes no pass when Length is 0, since the end value -1
				' is below the start. Each endRes.Samples(i) must be non-Nothing.
				Dim res As EndResultData = endRes.Samples(i)
				Dim newEndResult As New CalculationLib.EndResult
				' SamplesResults receives entries in index order, so with 4 sample results they
				' take positions 0 to 3, provided the list starts empty.
				resContext.SamplesResults.Add(newEndResult)
				' Same rule as for reagents: ResME and ResCopies are written only when not
				' Nothing, so either key may be missing.
				If (res.ResME IsNot Nothing) Then
					If (newEndResult.TestResults.ContainsKey("ResME")) Then
						newEndResult.TestResults("ResME") = res.ResME
					Else
						' A sample's TestResults gets "ResME" only when ResME is set. A consumer
						' has to test ContainsKey before reading it.
						newEndResult.TestResults.Add("ResME", res.ResME)
					End If
				End If
				If (res.ResCopies IsNot Nothing) Then
					If (newEndResult.TestResults.ContainsKey("ResCopies")) Then
						newEndResult.TestResults("ResCopies") = res.ResCopies
					Else
						' "ResCopies" is likewise written only when not Nothing, so a sample may
						' carry ResME, ResCopies, both or neither.
						newEndResult.TestResults.Add("ResCopies", res.ResCopies)
					End If
				End If
				' The cDNA keys are always written for samples, even when their values are
				' Nothing.
				If (newEndResult.AdditionalResults.ContainsKey("cDNA_HCV")) Then
					newEndResult.AdditionalResults("cDNA_HCV") = res.AdditionalResults.cDNA_HCV
				Else
					' cDNA_HCV is written for each sample from res.AdditionalResults, which must
					' be non-Nothing.
					newEndResult.AdditionalResults.Add("cDNA_HCV", res.AdditionalResults.cDNA_HCV)
				End If
				If (newEndResult.AdditionalResults.ContainsKey("cDNA_IC")) Then
					newEndResult.AdditionalResults("cDNA_IC") = res.AdditionalResults.cDNA_IC
				Else
					' cDNA_IC is added alongside cDNA_HCV, so both cDNA keys are present in each
					' sample's AdditionalResults.
					newEndResult.AdditionalResults.Add("cDNA_IC", res.AdditionalResults.cDNA_IC)
				End If

				' Each sample result carries its own "Mix1" entry with Green and Yellow Ct.
				' Mixes.Mix1.Channels must be non-Nothing for every sample result.
				Dim mixResult As New CalculationLib.AdditionalResultForMix
				' AdditionalMixResults of a fresh sample EndResult receives "Mix1" once, so this
				' Add meets no duplicate.
				newEndResult.AdditionalMixResults.Add("Mix1", mixResult)
				Dim channelRes As New CalculationLib.AdditionalResultForChannel
				mixResult.ChannelResults.Add("Green", channelRes)
				If (channelRes.Results.ContainsKey("Ct")) Then
					channelRes.Results("Ct") = res.AdditionalResults.Mixes.Mix1.Channels.Green.Ct
				Else
					' The sample's Green Ct is read straight from Mixes.Mix1.Channels.Green, which
					' must be non-Nothing for each sample result.
					channelRes.Results.Add("Ct", res.AdditionalResults.Mixes.Mix1.Channels.Green.Ct)
				End If
				' A separate object for Yellow, so the Yellow Ct does not overwrite the Green
				' one.
				channelRes = New CalculationLib.AdditionalResultForChannel
				mixResult.ChannelResults.Add("Yellow", channelRes)
				If (channelRes.Results.ContainsKey("Ct")) Then
					channelRes.Results("Ct") = res.AdditionalResults.Mixes.Mix1.Channels.Yellow.Ct
				Else
					' The sample's Yellow Ct goes into its own channel object. After this, each
					' sample's "Mix1" entry holds a Green and a Yellow Ct.
					channelRes.Results.Add("Ct", res.AdditionalResults.Mixes.Mix1.Channels.Yellow.Ct)
				End If
			Next
		End If
		' Run-level calibration values are stored once on the context under "Mix1", not per
		' result: CorrCoeff, B, K and Efficiency for each of Green and Yellow.
		Dim mixData As CalculationLib.AdditionalResultForMix = New CalculationLib.AdditionalResultForMix
		' This run-level "Mix1" entry goes on resContext.AdditionalMixResults, apart from the
		' per-result AdditionalMixResults filled above.
		resContext.AdditionalMixResults.Add("Mix1", mixData)
		' endRes.AdditionalResults.Mixes.Mix1.Channels and its Green and Yellow members are read
		' without checks, so ExecuteCalculate must fill them even when no results were returned.
		Dim channelResult As CalculationLib.AdditionalResultForChannel = New CalculationLib.AdditionalResultForChannel
		mixData.ChannelResults.Add("Green", channelResult)

		If (channelResult.Results.ContainsKey("CorrCoeff")) Then
			channelResult.Results("CorrCoeff") = endRes.AdditionalResults.Mixes.Mix1.Channels.Green.CorrCoeff
		Else
			' CorrCoeff comes from the run-level endRes.AdditionalResults, not from any single
			' sample or reagent result.
			channelResult.Results.Add("CorrCoeff", endRes.AdditionalResults.Mixes.Mix1.Channels.Green.CorrCoeff)
		End If

		If (channelResult.Results.ContainsKey("B")) Then
			channelResult.Results("B") = endRes.AdditionalResults.Mixes.Mix1.Channels.Green.B
		Else
			' The "B" value for Green is stored under the key "B", exactly as named on the channel
			' object.
			channelResult.Results.Add("B", endRes.AdditionalResults.Mixes.Mix1.Channels.Green.B)
		End If

		If (channelResult.Results.ContainsKey("K")) Then
			channelResult.Results("K") = endRes.AdditionalResults.Mixes.Mix1.Channels.Green.K
		Else
			' The "K" value for Green is stored under "K", the third of the four run-level keys.
			channelResult.Results.Add("K", endRes.AdditionalResults.Mixes.Mix1.Channels.Green.K)
		End If

		If (channelResult.Results.ContainsKey("Efficiency")) Then
			channelResult.Results("Efficiency") = endRes.AdditionalResults.Mixes.Mix1.Channels.Green.Efficiency
		Else
			' After Efficiency, the Green entry holds four keys: CorrCoeff, B, K and Efficiency.
			channelResult.Results.Add("Efficiency", endRes.AdditionalResults.Mixes.Mix1.Channels.Green.Efficiency)
		End If
		' A new object for Yellow, for the same reason as in the per-result mapping; sharing
		' it would let Yellow values overwrite Green ones.
		channelResult = New CalculationLib.AdditionalResultForChannel
		' "Yellow" is the second key in mixData.ChannelResults, so this Add cannot collide with
		' "Green".
		mixData.ChannelResults.Add("Yellow", channelResult)
		If (channelResult.Results.ContainsKey("CorrCoeff")) Then
			channelResult.Results("CorrCoeff") = endRes.AdditionalResults.Mixes.Mix1.Channels.Yellow.CorrCoeff
		Else
			' Yellow CorrCoeff is read from the Yellow channel of the run-level results, separate
			' from the Green value.
			channelResult.Results.Add("CorrCoeff", endRes.AdditionalResults.Mixes.Mix1.Channels.Yellow.CorrCoeff)
		End If
		If (channelResult.Results.ContainsKey("B")) Then
			channelResult.Results("B") = endRes.AdditionalResults.Mixes.Mix1.Channels.Yellow.B
		Else
			' Yellow "B" is stored under the same key name as Green "B", but in the Yellow
			' channel's own Results dictionary.
			channelResult.Results.Add("B", endRes.AdditionalResults.Mixes.Mix1.Channels.Yellow.B)
		End If
		If (channelResult.Results.ContainsKey("K")) Then
			channelResult.Results("K") = endRes.AdditionalResults.Mixes.Mix1.Channels.Yellow.K
		Else
			' Yellow "K" is likewise kept in the Yellow dictionary, so Green "K" stays unchanged.
			channelResult.Results.Add("K", endRes.AdditionalResults.Mixes.Mix1.Channels.Yellow.K)
		End If
		If (channelResult.Results.ContainsKey("Efficiency")) Then
			channelResult.Results("Efficiency") = endRes.AdditionalResults.Mixes.Mix1.Channels.Yellow.Efficiency
		Else
			' Yellow ends with the same four keys as Green, each filled from the Yellow channel.
			channelResult.Results.Add("Efficiency", endRes.AdditionalResults.Mixes.Mix1.Channels.Yellow.Efficiency)
		End If
		' Graphs.Add throws on a duplicate key, so each graph is added once to the freshly
		' created context. endRes.Graphs.GreenCalibration and YellowCalibration must be
		' non-Nothing, because their members are read directly.
		resContext.Graphs.Add("GreenCalibration", New CalculationLib.GraphContext)
		' The entry is fetched back through the indexer right after Add, so the Components
		' dictionary written to belongs to the GraphContext just created.
		resContext.Graphs("GreenCalibration").Components.Add("CalibrationLine", endRes.Graphs.GreenCalibration.CalibrationLine)
		' CalibrationPoints goes into the same Components dictionary under a second key, so each
		' calibration graph ends with two components.
		resContext.Graphs("GreenCalibration").Components.Add("CalibrationPoints", endRes.Graphs.GreenCalibration.CalibrationPoints)
		' The Yellow calibration graph is built the same way under its own key. The two graph keys
		' differ, so neither Add meets a duplicate.
		resContext.Graphs.Add("YellowCalibration", New CalculationLib.GraphContext)
		' The Yellow line is read from endRes.Graphs.YellowCalibration, separate from the Green
		' graph's line.
		resContext.Graphs("YellowCalibration").Components.Add("CalibrationLine", endRes.Graphs.YellowCalibration.CalibrationLine)
		' After this, Graphs holds "GreenCalibration" and "YellowCalibration", each with
		' "CalibrationLine" and "CalibrationPoints".
		resContext.Graphs("YellowCalibration").Components.Add("CalibrationPoints", endRes.Graphs.YellowCalibration.CalibrationPoints)
		' resContext is created in this call and is never passed to ExecuteCalculate, so each call
		' returns its own ResultContext.
		Return resContext
	End Function

End Class
