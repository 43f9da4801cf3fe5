' Stands in for the host application's CalculationLib: what a calculation plug-in hands back to
' the PCR analysis program for one run. Only the members the plug-in uses.

Public Enum E_RunStatus
    Success
    Failure
End Enum

Public Enum E_DigitalResultPrefix
    ''' <summary>No prefix: the result is inside the range.</summary>
    None = 0
    Больше
    Меньше
End Enum

Public Class DigitalTestResult
    Public Result As Double
    Public Prefix As E_DigitalResultPrefix
    Public IsError As Boolean
    Public ErrorMessage1 As String
    Public ErrorMessage2 As String
End Class

Public Class ResultContext
    Public RunStatus As E_RunStatus
    Public ErrorMessage1 As String
    Public ErrorMessage2 As String
    ''' <summary>Reagent key -> one result per measurement.</summary>
    Public ReagentResults As New Dictionary(Of String, List(Of EndResult))
    Public SamplesResults As New List(Of EndResult)
    Public AdditionalMixResults As New Dictionary(Of String, AdditionalResultForMix)
    Public Graphs As New Dictionary(Of String, GraphContext)
End Class

Public Class EndResult
    Public TestResults As New Dictionary(Of String, DigitalTestResult)
    Public AdditionalResults As New Dictionary(Of String, Double)
    Public AdditionalMixResults As New Dictionary(Of String, AdditionalResultForMix)
End Class

Public Class AdditionalResultForMix
    Public ChannelResults As New Dictionary(Of String, AdditionalResultForChannel)
End Class

Public Class AdditionalResultForChannel
    Public Results As New Dictionary(Of String, Double)
End Class

Public Class GraphContext
    ''' <summary>Component name -> a GraphLine or GraphPoints.</summary>
    Public Components As New Dictionary(Of String, Object)
End Class

Namespace GraphComponents
    ''' <summary>The line y = K * x + B.</summary>
    Public Class GraphLine
        Public K As Double
        Public B As Double
    End Class

    Public Class GraphPoints
        Public Points As New List(Of GraphPoint)
    End Class

    Public Class GraphPoint
        Public X As Double
        Public Y As Double
    End Class
End Namespace
