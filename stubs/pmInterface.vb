' Stand-in for pmInterface, the SDK of the backtest host that loads ranking plug-ins. The host itself
' is not rebuilt: this holds what pmXLSRanking calls, and the public side through which a host (the
' example and the tests) drives a plug-in.
Namespace pmInterface.pmExData

    Public Enum exParamType
        Str
        Numeric
        [Boolean]
    End Enum

    Public Class exTraceValue
        Public Name As String
        Public Value As String
    End Class

    Public Class exParameter
        Public Name As String
        Public ParamType As exParamType
        Public Description As String
        Public DefaultValue As String
        ' Nothing until the host sets it.
        Public Value As String
    End Class

    Public Class InstrumentRecord
        Public Symbol As String
    End Class

    Public Class PriceBar
        Public BarDate As DateTime
    End Class

End Namespace

Namespace pmInterface

    Public MustInherit Class pmRankingBase
        Public StrategyName As String
        Public StrategyDescription As String
        Public LogFileName As String
        Public HistoricalBars As Integer
        Public RankHighToLow As Boolean
        Public ReadOnly Parameters As New List(Of pmExData.exParameter)
        ' Set by the host: its QA log switch and file, and before each bar the instrument, its
        ' price bars and the index of the current bar.
        Public QALog As Boolean
        Public QALogFileName As String = "QALog.log"
        Public InstRec As pmExData.InstrumentRecord
        Public prc() As pmExData.PriceBar
        Public BarNumber As Integer
        Protected dRankValue As Double
        Protected bAllowTrading As Boolean = True
        Protected tv() As pmExData.exTraceValue

        Public MustOverride Function GetRankingValue() As Double
        Public MustOverride ReadOnly Property TraceValues() As pmExData.exTraceValue()
        Protected MustOverride Sub SetInitialValues()
        Protected MustOverride Sub RecalcControlVariables()

        ' The host has SetInitialValues run once, and RecalcControlVariables after every value it sets.
        Public Sub Initialize()
            SetInitialValues()
            RecalcControlVariables()
        End Sub

        Public Sub SetParameterValue(ByVal sName As String, ByVal sValue As String)
            FindParameter(sName).Value = sValue
            RecalcControlVariables()
        End Sub

        Public Property TradingEnabled() As Boolean
            Get
                Return bAllowTrading
            End Get
            Set(ByVal value As Boolean)
                bAllowTrading = value
            End Set
        End Property

        Public ReadOnly Property HighValuesAreBetter() As Boolean
            Get
                Return RankHighToLow
            End Get
        End Property

        Protected Function PriceDate() As DateTime
            Return prc(BarNumber).BarDate
        End Function

        Protected Sub AddParameter(ByVal sName As String, ByVal eType As pmExData.exParamType, ByVal sDescription As String, ByVal sDefault As String)
            Parameters.Add(New pmExData.exParameter With {.Name = sName, .ParamType = eType, .Description = sDescription, .DefaultValue = sDefault})
        End Sub

        Private Function FindParameter(ByVal sName As String) As pmExData.exParameter
            Dim oParam = Parameters.Find(Function(p) p.Name = sName)
            If oParam Is Nothing Then Throw New ArgumentException("Unknown parameter: " & sName)
            Return oParam
        End Function

        Protected Function GetParameterValue(ByVal sName As String) As String
            Dim oParam = FindParameter(sName)
            Return If(oParam.Value, oParam.DefaultValue)
        End Function

        Protected Function GetParameterNumericValue(ByVal sName As String) As Double
            Return Double.Parse(GetParameterValue(sName), Globalization.CultureInfo.InvariantCulture)
        End Function

        Protected Function GetParameterBooleanValue(ByVal sName As String) As Boolean
            Return Boolean.Parse(GetParameterValue(sName))
        End Function

        Protected Sub WriteToLog(ByVal sLine As String)
            IO.File.AppendAllText(LogFileName, sLine & Environment.NewLine)
        End Sub

        Protected Sub WriteToQALog(ByVal sLine As String)
            IO.File.AppendAllText(QALogFileName, sLine & Environment.NewLine)
        End Sub

        Protected Sub ClearTraceValues()
            tv = New pmExData.exTraceValue() {}
        End Sub

        Protected Sub AddTraceValue(ByVal sName As String, ByVal sValue As String)
            tv = tv.Append(New pmExData.exTraceValue With {.Name = sName, .Value = sValue}).ToArray()
        End Sub
    End Class

End Namespace
