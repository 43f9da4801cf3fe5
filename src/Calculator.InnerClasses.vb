' Defines the nested data types that Calculator uses for one run, plus a Ct presence check. Inputs
' flow from RunResultsData through arrays of MeasureData, each mapping a mix name to a PointData,
' which maps a channel name to a ChannelData holding Ct and fluorescence. Outputs mirror that
' shape in EndResultsData, where each EndResultData carries two DigitalTestResult values and a
' tree of additional per-mix, per-channel numbers. The result-side wrapper classes build their
' dictionaries from their own Green, Yellow and Mix1 fields, so a value written through either
' path can be read through the other. The two CheckCtForNotNull overloads work as a pair: the
' array form loops over repeats and calls the single form on each.
Imports CalculationLib
Imports NumericalMethodsLibrary
Imports CalculationLib.GraphComponents
Imports System.Collections.Generic

Partial Public Class Calculator

#Region "Inner Classes"

    ''' <summary>
    ''' Holds numeric limits and paired Eng/Rus message texts as public fields with no initializers,
    ''' so the numbers start at 0 and the strings at Nothing until the caller sets them; nothing in
    ''' this file reads them.
    ''' </summary>
    Public Class SerieData

        Public CorrCoeffMin As Double

        Public ContaminationMessageRus As String

        Public NoDataErrorMessageEng As String

        Public CalibratorsFailureMessageEng As String

        Public ControlOKMessageEng As String

        Public R2FailureMessageEng As String

        Public CalibratorOKMessageRus As String

        Public CalibratorOKMessageEng As String

        Public ContaminationMessageEng As String

        Public ReactionFailureMessageEng As String

        Public CalibratorFailureMessageRus As String

        Public CalibratorFailureMessageEng As String

        Public CalibratorsFailureMessageRus As String

        Public R2FailureMessageRus As String

        Public FailurePos As String

        Public ReactionFailureMessageRus As String

        Public NoDataErrorMessageRus As String

        Public ControlOKMessageRus As String

        Public SampleReorderCommentEng As String

        Public VKOReorderCommentEng As String

        Public SampleReorderCommentRus As String

        Public VKOReorderCommentRus As String

        Public PC1max As Double

        Public PC1min As Double

        Public CoeffA_0_1 As Double

        Public BminusVKOCommentRus As String

        Public BminusVKOCommentEng As String

        Public FailureNeg As String

        Public EfHighFailureMessageEng As String

        Public EfHighFailureMessageRus As String

        Public EfLowFailureMessageEng As String

        Public EfLowFailureMessageRus As String

        Public EffMax As Double

        Public EffMin As Double

        Public LinMin1ME As Double

        Public LinMax0_1ME As Double

        Public LinMax0_2ME As Double

        Public LinMax1ME As Double

        Public LinMin0_1ME As Double

        Public CoeffB As Double

        Public LinMin0_2ME As Double

        Public PC2max As Double

        Public CoeffA_1 As Double

        Public CoeffA_0_2 As Double

        Public PC2min As Double

        Public C_K2 As Double

        Public C_B2 As Double

        Public C_B1 As Double

        Public C_K1 As Double

        Public C_VKOmax As Double

        Public LinMin_1_C As Double

        Public LinMax0_1C As Double

        Public LinMax0_2C As Double

        Public C_B3 As Double

        Public LinMin0_1C As Double

        Public C_K3 As Double

        Public LinMax_1_C As Double

        Public LinMin0_2C As Double

        Public LMECoeff As Double

        Public LCopyCoeff As Double


    End Class

    ''' <summary>
    ''' Threashold is stored as spelled, and FluorescenceValues may be Nothing, since no constructor
    ''' fills these fields.
    ''' </summary>
    Public Class ChannelData
        Public Info As ChannelInfo
        Public Ct As Double
        Public FluorescenceValues As Double()
        Public Threashold As Double
    End Class

    Public Class PointData
        Private _channels As Dictionary(Of String, ChannelData)

        Public MixName As String

        Public Green As ChannelData
        Public Yellow As ChannelData

        ''' <summary>
        ''' The dictionary reference is kept as given, not copied. Green and Yellow are looked up
        ''' once, here, by exact key, and stay Nothing when the key is absent. Keys added to the
        ''' dictionary later appear in All but not in these fields. A Nothing argument fails at the
        ''' first ContainsKey call.
        ''' </summary>
        Public Sub New(channels As Dictionary(Of String, ChannelData))
            _channels = channels
            If _channels.ContainsKey("Green") Then
                Me.Green = _channels("Green")
            End If
            If _channels.ContainsKey("Yellow") Then
                Me.Yellow = _channels("Yellow")
            End If
        End Sub

        Public ReadOnly Property All() As Dictionary(Of String, ChannelData)
            Get
                Return _channels
            End Get
        End Property
    End Class

    Public Class MeasureData
        Private _mixes As Dictionary(Of String, PointData)

        Public Mix1 As PointData

        ''' <summary>
        ''' Works like PointData. Only the "Mix1" key is given its own field, and it is read once,
        ''' at construction. Every other mix can be reached only through All.
        ''' </summary>
        Public Sub New(mixes As Dictionary(Of String, PointData))
            _mixes = mixes
            If _mixes.ContainsKey("Mix1") Then
                Me.Mix1 = _mixes("Mix1")
            End If
        End Sub

        Public ReadOnly Property All() As Dictionary(Of String, PointData)
            Get
                Return _mixes
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Adds patient-level fields to a measurement. Biomaterial defaults to
    ''' E_Biomaterials.NotDetermined, because that member has the value 0.
    ''' </summary>
    Public Class SampleMeasureData
        Inherits MeasureData

        Public Biomaterial As E_Biomaterials
        Public Age As Double
		Public Sex As E_Sex
		
		Public Sub New(mixesDict As Dictionary(Of String, PointData))
            MyBase.New(mixesDict)
        End Sub
    End Class

    ''' <summary>
    ''' Each reagent kind holds an array of repeated measurements. Each array stays Nothing until
    ''' assigned, and the array overload of CheckCtForNotNull returns False for such an array.
    ''' </summary>
    Public Class ReagentsData
        Public K1() As MeasureData
        Public K2() As MeasureData
        Public K3() As MeasureData
        Public B1() As MeasureData
        Public B2() As MeasureData
        Public B3() As MeasureData
        Public Bminus() As MeasureData
        Public Kminus() As MeasureData

        Public PC1() As MeasureData
        Public PC2() As MeasureData
    End Class

    ''' <summary>
    ''' Reagents is created eagerly, but its arrays and Samples remain Nothing until filled.
    ''' </summary>
    Public Class RunResultsData
        Public Samples() As SampleMeasureData
		Public Reagents As New ReagentsData
	End Class

    ''' <summary>
    ''' Has the same fields as ReagentsData, typed as end results, so code can pair each input
    ''' repeat with the result at the same index.
    ''' </summary>
    Public Class ReagentsEndResultsData
        Public K1() As EndResultData
        Public K2() As EndResultData
        Public K3() As EndResultData
        Public B1() As EndResultData
        Public B2() As EndResultData
        Public B3() As EndResultData
        Public Bminus() As EndResultData
        Public Kminus() As EndResultData

        Public PC1() As EndResultData
        Public PC2() As EndResultData
    End Class

    Public Class SampleChannelForMixAdditionalResultData
        Public Ct As Double
    End Class

    ''' <summary>
    ''' Green and Yellow are initialized before this constructor body runs, so the dictionary
    ''' receives those same non-null instances. If either field is later replaced with a new object,
    ''' the field and All no longer point to the same data.
    ''' </summary>
    Public Class SampleChannelsForMixAdditionalResultData
        Private _channels As Dictionary(Of String, SampleChannelForMixAdditionalResultData)

        Public Green As New SampleChannelForMixAdditionalResultData
        Public Yellow As New SampleChannelForMixAdditionalResultData

        Public Sub New()
            _channels = New Dictionary(Of String, SampleChannelForMixAdditionalResultData)
            _channels.Add("Green", Green)
            _channels.Add("Yellow", Yellow)
        End Sub

        Public ReadOnly Property All() As Dictionary(Of String, SampleChannelForMixAdditionalResultData)
            Get
                Return _channels
            End Get
        End Property
    End Class

    Public Class SampleMixAdditionalResultData
        Public Channels As New SampleChannelsForMixAdditionalResultData
    End Class

    ''' <summary>
    ''' Uses the same pattern with a single prebuilt "Mix1" entry that shares its instance with the
    ''' Mix1 field.
    ''' </summary>
    Public Class SampleMixesAdditionalResultData
        Private _mixes As Dictionary(Of String, SampleMixAdditionalResultData)

        Public Mix1 As New SampleMixAdditionalResultData

        Public Sub New()
            _mixes = New Dictionary(Of String, SampleMixAdditionalResultData)
            _mixes.Add("Mix1", Mix1)
        End Sub

        Public ReadOnly Property All() As Dictionary(Of String, SampleMixAdditionalResultData)
            Get
                Return _mixes
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Both doubles start at 0. Mixes is built eagerly, so Mixes.Mix1.Channels.Green.Ct can be
    ''' written without any null checks.
    ''' </summary>
    Public Class SampleAdditionalResultData
        Public cDNA_HCV As Double
        Public cDNA_IC As Double

        Public Mixes As New SampleMixesAdditionalResultData
    End Class

    ''' <summary>
    ''' Stores the fitted line values and efficiency for one channel of one mix. All four start at 0
    ''' until a calculation writes them.
    ''' </summary>
    Public Class ChannelForMixAdditionalResultData
        Public CorrCoeff As Double
        Public B As Double
        Public K As Double
        Public Efficiency As Double
    End Class

    ''' <summary>
    ''' Uses the same shared-instance dictionary pattern as
    ''' SampleChannelsForMixAdditionalResultData, but for fit results instead of Ct.
    ''' </summary>
    Public Class ChannelsForMixAdditionalResultData
        Private _channels As Dictionary(Of String, ChannelForMixAdditionalResultData)

        Public Green As New ChannelForMixAdditionalResultData
        Public Yellow As New ChannelForMixAdditionalResultData

        Public Sub New()
            _channels = New Dictionary(Of String, ChannelForMixAdditionalResultData)
            _channels.Add("Green", Green)
            _channels.Add("Yellow", Yellow)
        End Sub

        Public ReadOnly Property All() As Dictionary(Of String, ChannelForMixAdditionalResultData)
            Get
                Return _channels
            End Get
        End Property
    End Class

    Public Class MixAdditionalResultData
        Public Channels As New ChannelsForMixAdditionalResultData
    End Class

    Public Class MixesAdditionalResultData
        Private _mixes As Dictionary(Of String, MixAdditionalResultData)

        Public Mix1 As New MixAdditionalResultData

        Public Sub New()
            _mixes = New Dictionary(Of String, MixAdditionalResultData)
            _mixes.Add("Mix1", Mix1)
        End Sub

        Public ReadOnly Property All() As Dictionary(Of String, MixAdditionalResultData)
            Get
                Return _mixes
            End Get
        End Property
    End Class

    Public Class AdditionalResultData
        Public Mixes As New MixesAdditionalResultData
    End Class

    ''' <summary>
    ''' Has the same shape as AdditionalResultData. EndResultsData uses this type for run-level
    ''' values.
    ''' </summary>
    Public Class RunAdditionalResultData
        Public Mixes As New MixesAdditionalResultData

    End Class

    Public Class EndResultData
        Public ResME As DigitalTestResult
        Public ResCopies As DigitalTestResult

        Public AdditionalResults As SampleAdditionalResultData

        ''' <summary>
        ''' Creates all three members up front, so a new result never exposes Nothing in them.
        ''' </summary>
        Public Sub New()
            ResME = New DigitalTestResult
            ResCopies = New DigitalTestResult
            AdditionalResults = New SampleAdditionalResultData
        End Sub
    End Class

    Public Class GreenCalibrationData
        Public CalibrationLine As New GraphLine
        Public CalibrationPoints As New GraphPoints
    End Class

    Public Class YellowCalibrationData
        Public CalibrationLine As New GraphLine
        Public CalibrationPoints As New GraphPoints
    End Class


    ''' <summary>
    ''' Keeps one calibration line and one point set per channel, each created empty.
    ''' </summary>
    Public Class GraphsData
        Public GreenCalibration As New GreenCalibrationData
        Public YellowCalibration As New YellowCalibrationData
    End Class

    Public Class EndResultsData
        Public Samples() As EndResultData

        Public Reagents As New ReagentsEndResultsData
        ''' <summary>
        ''' Assigning Nothing to an enum field gives its zero value, so this is the same as leaving
        ''' the field uninitialized.
        ''' </summary>
        Public RunStatus As E_RunStatus = Nothing
        Public RunComment1 As String
        Public RunComment2 As String
        Public Graphs As New GraphsData
        Public AdditionalResults As New RunAdditionalResultData
    End Class


    Public Enum E_Biomaterials
        NotDetermined = 0
        Plasma_1 = 1
        Plasma_0_2 = 2
        Plasma = 3
    End Enum


#End Region




#Region "Old Calulation Code"

    ''' <summary>
    ''' Returns True as soon as any repeat has at least one usable Ct. A Nothing array or an empty
    ''' array gives False. Each element is passed on unchecked, so the elements themselves must not
    ''' be Nothing.
    ''' </summary>
    Public Function CheckCtForNotNull(repeatsMeasureData() As MeasureData) As Boolean
        Dim result As Boolean

        If repeatsMeasureData Is Nothing Then
            Return False
        End If

        For Each repeatMeasureData As MeasureData In repeatsMeasureData
            result = CheckCtForNotNull(repeatMeasureData)
            If result = True Then
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Treats Double.PositiveInfinity as "no Ct" and skips mixes and channels that are Nothing. The
    ''' measureData argument itself must not be Nothing. For example, if Mix1 has Green Ct =
    ''' +Infinity and Yellow Ct = 27.3, the result is True. If both are +Infinity, the result is
    ''' False.
    ''' </summary>
    Public Function CheckCtForNotNull(measureData As MeasureData) As Boolean

        For Each mix As PointData In measureData.All.Values

            If mix IsNot Nothing Then
                For Each channel As ChannelData In mix.All.Values
                    ' This is an inequality test, so NaN and negative infinity also count as
                    ' present and return True.
                    If channel IsNot Nothing AndAlso channel.Ct <> Double.PositiveInfinity Then
                        Return True
                    End If
                Next
            End If

        Next

        Return False

    End Function
#End Region

End Class
