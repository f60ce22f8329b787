' Drives pmXLSRanking through the stand-in host's public side, as a host does, on ranks.xls:
' Symbol (A), Date (B), Alt (C), Ticker (D) and Rank (G) for AAA/XA on 2, 5 and 10 Jan 2024 and
' BBB/XB on 2 and 8 Jan 2024, with Rank 1.5, 3.25, 4, 2 and 6 and Alt 10 to 50.
Public Class pmXLSRankingTests

    ''' <summary>
    ''' Each pair is applied in order after FileName. Split has no limit here, so a value is cut at
    ''' a second '='. "FileName=" stores "", not Nothing, so GetParameterValue returns "" rather
    ''' than the default.
    ''' </summary>
    Private Shared Function NewRanking(ParamArray sPairs() As String) As pmXLSRanking.pmXLSRanking
        Dim oRanking As New pmXLSRanking.pmXLSRanking
        oRanking.Initialize()
        oRanking.SetParameterValue("FileName", "ranks.xls")
        For Each sPair As String In sPairs
            Dim sParts() As String = sPair.Split("="c)
            oRanking.SetParameterValue(sParts(0), sParts(1))
        Next
        Return oRanking
    End Function

    ''' <summary>
    ''' Two bars with BarNumber 1 make the given day the current price date. TradingEnabled is reset
    ''' so each assertion sees only this call's effect.
    ''' </summary>
    Private Shared Function Rank(ByVal oRanking As pmXLSRanking.pmXLSRanking, ByVal sSymbol As String, ByVal dDate As Date) As Double
        oRanking.InstRec = New InstrumentRecord With {.Symbol = sSymbol}
        oRanking.prc = {New PriceBar With {.BarDate = dDate.AddDays(-1)}, New PriceBar With {.BarDate = dDate}}
        oRanking.BarNumber = 1
        oRanking.TradingEnabled = True
        Return oRanking.GetRankingValue()
    End Function

    <Fact>
    Public Sub RegistersNameDescriptionLogFileAndParameters()
        Dim oRanking As New pmXLSRanking.pmXLSRanking
        oRanking.Initialize()
        Assert.Equal("XLS Ranking Import", oRanking.StrategyName)
        Assert.StartsWith("Import ranking values from an Excel sheet.", oRanking.StrategyDescription)
        Assert.Equal("XLSRanking.log", oRanking.LogFileName)
        ' An empty default leaves two spaces after the type, as in the FileName line. Splitting at
        ' "  If low" compares only the leading part of each description.
        Assert.Equal({"FileName Str  Name of the Excel file that contains the ranking values.",
                      "SymbolColumn Str A Column containing the symbol value.",
                      "DateColumn Str B Column containing the date value that is used to match the symbol's price date.",
                      "RankingColumn Str G Column containing the rank value.",
                      "RankHighToLow Boolean False Should this ranking value be sorted in descending sort",
                      "RankValueLimit Numeric 0 For this value, symbol will be filtered out."},
                     oRanking.Parameters.Select(Function(p) $"{p.Name} {p.ParamType} {p.DefaultValue} {p.Description}".Split("  If low")(0)))
    End Sub

    <Fact>
    Public Sub ParameterValuesReachTheLookup()
        Dim oRanking = NewRanking("SymbolColumn=D", "RankingColumn=C", "RankHighToLow=True")
        Assert.True(oRanking.HighValuesAreBetter)
        ' Column D is Ticker and C is Alt, and Alt runs 10 to 50 down the five rows, so XA's
        ' second row gives 20. AAA is in no Ticker cell and is expected to get Double.MinValue.
        Assert.Equal(20.0, Rank(oRanking, "XA", #2024-01-05#))
        Assert.True(oRanking.TradingEnabled)
        Assert.Equal(Double.MinValue, Rank(oRanking, "AAA", #2024-01-05#))
    End Sub

    <Fact>
    Public Sub RanksFromXlsCarryingTheLastValueForward()
        IO.File.Delete("XLSRanking.log")
        Dim oRanking = NewRanking()
        ' The day before BBB's first row is expected to give Double.MaxValue with trading off. A
        ' day between two rows takes the earlier row's value, here BBB's 2.
        Assert.Equal(Double.MaxValue, Rank(oRanking, "BBB", #2024-01-01#))
        Assert.False(oRanking.TradingEnabled)
        Assert.Equal(2.0, Rank(oRanking, "BBB", #2024-01-02#))
        Assert.Equal(2.0, Rank(oRanking, "BBB", #2024-01-02#))
        Assert.Equal(2.0, Rank(oRanking, "BBB", #2024-01-05#))
        Assert.Equal(3.25, Rank(oRanking, "AAA", #2024-01-05#))
        Assert.Equal(3.25, Rank(oRanking, "AAA", #2024-01-05#))
        Assert.Equal(3.25, Rank(oRanking, "AAA", #2024-01-09#))
        ' A day after AAA's last row gets that row's Rank, 4.
        Assert.Equal(4.0, Rank(oRanking, "AAA", #2024-02-01#))
        Assert.Equal(Double.MaxValue, Rank(oRanking, "CCC", #2024-01-05#))
        oRanking.prc = Nothing
        oRanking.TradingEnabled = True
        Assert.Equal(Double.MaxValue, oRanking.GetRankingValue())
        Assert.False(oRanking.TradingEnabled)
        Dim sLog As String = IO.File.ReadAllText("XLSRanking.log")
        Assert.Contains("LOADED", sLog)
        ' The line is tab-separated, and its date and value use the current culture's formatting.
        Assert.Contains("Get AAA" & vbTab & "0" & vbTab & #2024-01-09#.ToShortDateString & vbTab & (3.25).ToString, sLog)
    End Sub

    <Fact>
    Public Sub ValuesBeyondTheLimitTurnTradingOff()
        ' AAA's rows rank 1.5 then 3.25, and BBB's second row ranks 6. Trading goes off for 1.5
        ' high-to-low and for 6 low-to-high, yet stays on for 3.25, which equals the limit.
        Dim oHigh = NewRanking("RankHighToLow=True", "RankValueLimit=3.25")
        Rank(oHigh, "AAA", #2024-01-02#)
        Assert.False(oHigh.TradingEnabled)
        Rank(oHigh, "AAA", #2024-01-05#)
        Assert.True(oHigh.TradingEnabled)
        Dim oLow = NewRanking("RankValueLimit=3.25")
        Rank(oLow, "BBB", #2024-01-08#)
        Assert.False(oLow.TradingEnabled)
        Rank(oLow, "AAA", #2024-01-05#)
        Assert.True(oLow.TradingEnabled)
    End Sub

    <Theory>
    <InlineData("FileName=", "Parameter FileName must be entered.")>
    <InlineData("FileName=missing.xls", "Excel file does not exist: missing.xls")>
    <InlineData("FileName=ranks.xlsx", "Unable to load: ranks.xlsx." & vbCrLf & "Unable to access a needed Zip Component.")>
    <InlineData("DateColumn=1", "Ranking parameter DateColumn contains an invalid value (1).")>
    Public Sub FailuresEndInThePluginsOwnMessage(ByVal sPair As String, ByVal sMessage As String)
        ' An empty ranks.xlsx exists for every case. The expected Zip message fits
        ' Chilkat.Zip.UnlockComponent here returning False for any code.
        IO.File.WriteAllText("ranks.xlsx", "")
        Dim oRanking = NewRanking(sPair)
        ' Assert.Throws wants exactly System.Exception, so a subclass such as ArgumentException
        ' would fail it. Contains allows text around the plug-in's message.
        Dim ex = Assert.Throws(Of Exception)(Function() Rank(oRanking, "AAA", #2024-01-05#))
        Assert.Contains(sMessage, ex.Message)
    End Sub

    <Fact>
    Public Sub QALogGetsTheRankValueAndTradingLines()
        Dim oRanking = NewRanking("RankHighToLow=True")
        oRanking.QALog = True
        ' GetTempFileName creates an empty file, so only this call's lines are read back. "bar 1"
        ' follows from Rank setting BarNumber 1.
        oRanking.QALogFileName = IO.Path.GetTempFileName()
        Rank(oRanking, "AAA", #2024-01-05#)
        Dim sLog As String = IO.File.ReadAllText(oRanking.QALogFileName)
        Assert.Contains("XLSRanking RankValue for AAA on ", sLog)
        Assert.Contains("=" & (3.25).ToString & " on bar 1", sLog)
        Assert.Contains("Trading Enabled=True", sLog)
    End Sub

    <Fact>
    Public Sub TraceValuesReportTheLastCall()
        Dim oRanking = NewRanking("RankHighToLow=True")
        ' CCC is ranked first, yet only AAA's two entries are expected, so trace values must not
        ' pile up across calls.
        Rank(oRanking, "CCC", #2024-01-05#)
        Rank(oRanking, "AAA", #2024-01-05#)
        Assert.Equal({"RankValue=" & (3.25).ToString, "TradingEnabled=True"}, oRanking.TraceValues.Select(Function(t) t.Name & "=" & t.Value))
    End Sub

End Class
