' The start: plays the backtest host's part for pmXLSRanking through the stand-in host's public side.
' Arguments: FILE SYMBOLS DATES [Name=Value ...], symbols and dates (yyyy-MM-dd) comma-separated.
Module Program

    ''' <summary>
    ''' Exit code is 2 for fewer than three arguments, 1 when anything in the Try throws, and 0
    ''' otherwise. The parameters are listed before that check, so a bare run still shows them.
    ''' </summary>
    Function Main(ByVal args() As String) As Integer
        Dim oRanking As New pmXLSRanking.pmXLSRanking
        oRanking.Initialize()
        Console.WriteLine(oRanking.StrategyName & ": " & oRanking.StrategyDescription)
        For Each oParam In oRanking.Parameters
            Console.WriteLine($"  {oParam.Name} ({oParam.ParamType}, default ""{oParam.DefaultValue}""): {oParam.Description}")
        Next
        If args.Length < 3 Then
            Console.Error.WriteLine("Usage: FILE SYMBOLS DATES [Name=Value ...] [QALog=True]")
            Return 2
        End If
        Try
            oRanking.SetParameterValue("FileName", args(0))
            For Each sPair As String In args.Skip(3)
                ' The limit of 2 keeps any later '=' in the value, so "FileName=a=b.xls" sets
                ' "a=b.xls". A pair with no '=' makes sParts(1) throw, giving exit code 1.
                Dim sParts() As String = sPair.Split("="c, 2)
                ' QALog is a host field, not a registered parameter, so SetParameterValue would
                ' reject it as unknown.
                If sParts(0) = "QALog" Then
                    oRanking.QALog = Boolean.Parse(sParts(1))
                Else
                    oRanking.SetParameterValue(sParts(0), sParts(1))
                End If
            Next
            Dim sSymbols() As String = args(1).Split(","c)
            Dim oBars() As PriceBar = args(2).Split(","c).Select(Function(s) New PriceBar With {.BarDate = Date.ParseExact(s, "yyyy-MM-dd", Nothing)}).ToArray()
            For iBar As Integer = 0 To oBars.Length - 1
                Dim oRows As New List(Of (Symbol As String, Value As Double, Trading As Boolean, Trace As String))
                For Each sSymbol As String In sSymbols
                    oRanking.InstRec = New InstrumentRecord With {.Symbol = sSymbol}
                    oRanking.prc = oBars
                    oRanking.BarNumber = iBar
                    ' Reset for every symbol, because the plug-in may turn trading off and the
                    ' base field keeps that value into the next call.
                    oRanking.TradingEnabled = True
                    Dim dValue As Double = oRanking.GetRankingValue()
                    oRows.Add((sSymbol, dValue, oRanking.TradingEnabled, String.Join(", ", oRanking.TraceValues.Select(Function(t) t.Name & "=" & t.Value))))
                Next
                Console.WriteLine(oBars(iBar).BarDate.ToString("yyyy-MM-dd"))
                ' The sort follows HighValuesAreBetter: with it False, values 3.25 and 2 print as
                ' 2 then 3.25, and ties keep symbol order.
                For Each oRow In If(oRanking.HighValuesAreBetter, oRows.OrderByDescending(Function(r) r.Value), oRows.OrderBy(Function(r) r.Value))
                    Console.WriteLine($"  {oRow.Symbol}  {oRow.Value}  trading enabled: {oRow.Trading}  [{oRow.Trace}]")
                Next
            Next
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
        Return 0
    End Function

End Module
