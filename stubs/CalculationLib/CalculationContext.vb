' Stands in for the host application's CalculationLib: the contract through which the PCR
' analysis program hands one run to a calculation plug-in. Only the members the plug-in uses.

''' <summary>
''' What the host calls on a calculation plug-in.
''' </summary>
Public Interface ICalculator
    Function Calculate(context As CalculationContext) As ResultContext
End Interface

''' <summary>
''' One run: its settings, channel descriptions and measured values.
''' </summary>
Public Class CalculationContext
    ''' <summary>Setting name -> a number or a text.</summary>
    Public SerieValues As New Dictionary(Of String, Object)
    ''' <summary>Mix name -> channel name -> description.</summary>
    Public ChannelsInfo As New Dictionary(Of String, Dictionary(Of String, ChannelInfo))
    Public SourceMeasuredValues As New MeasuredValues
    Public ProcessedMeasuredValues As New MeasuredValues
    Public FilteredMeasuredValues As New MeasuredValues
End Class

Public Class MeasuredValues
    ''' <summary>Reagent key (K1, B1, Bminus, PC1, ...) -> its measurements.</summary>
    Public ReagentValues As New Dictionary(Of String, List(Of MeasureContext))
    Public Samples As New List(Of MeasureContext)
End Class

Public Class MeasureContext
    ''' <summary>Mix name -> the point measured in that mix.</summary>
    Public Points As New Dictionary(Of String, PointContext)
    Public Age As Double
    Public Sex As E_Sex
    Public Biomaterial As String
End Class

Public Class PointContext
    ''' <summary>Channel name -> the values measured in that channel.</summary>
    Public Channels As New Dictionary(Of String, ChannelContext)
End Class

Public Class ChannelContext
    ''' <summary>"Ct", "FluorescenceValues", "Threashold" -> value.</summary>
    Public Values As New Dictionary(Of String, Object)
End Class

Public Class ChannelInfo
    Public Name As String
    Public TestDetecting As String
    Public IsVko As Boolean
    Public ChannelBinding1 As String
    Public ChannelBinding2 As String
End Class

Public Enum E_Sex
    NotDetermined = 0
End Enum
