' Supplies a per-symbol ranking value for each price bar from a user-supplied spreadsheet whose
' rows hold a symbol, a date and a numeric ranking. On the first lookup, the first worksheet is
' read into per-symbol arrays of date/value pairs, with a dictionary mapping each symbol to its
' array slot. Later lookups walk forward from a cursor stored per symbol, so queries are expected
' in rising date order. GetRankingValue turns the looked-up value into a rank, and disables
' trading when the value is missing or fails the configured limit.
Imports pmInterface.pmExData
Imports GemBox.Spreadsheet.ExcelFile
Imports Chilkat

Public Class pmXLSRanking
    Inherits pmInterface.pmRankingBase

    Private sFileName As String
    Private sSymbolColumn As String
    Private sDateColumn As String
    Private sValueColumn As String
    Private dRankLimit As Decimal
    ''' <summary>
    ''' One dated ranking entry read from a spreadsheet row.
    ''' </summary>
    Private Structure RankValues
        Dim rDate As DateTime
        Dim rValue As Decimal
    End Structure
    ''' <summary>
    ''' Entries for one symbol, in the order their rows appear in the sheet. iRankCount is the
    ''' number of used slots in rv, and iLastReferenced is the forward-search cursor into rv.
    ''' </summary>
    Private Structure SymbolRanks
        Dim iLastReferenced As Integer
        Dim iRankCount As Integer
        Dim rv() As RankValues
    End Structure

    ''' <summary>
    ''' Stays Nothing until the first lookup triggers loading, which is how GetSavedSymbolRanking
    ''' knows to load.
    ''' </summary>
    Private mRankValues() As SymbolRanks = Nothing
    ''' <summary>
    ''' Maps a symbol to its index in mRankValues; indexes are handed out in insertion order 0, 1, 2
    ''' and so on.
    ''' </summary>
    Private SavedSymbols As IDictionary(Of String, Integer) = New Dictionary(Of String, Integer)


    Private Function GetSavedSymbolRanking(ByVal sSym As String, ByVal dKey As DateTime) As Decimal
        WriteToLog("GetSavedSymbolRanking for " & sSym & " on " & dKey.ToShortDateString)
        If mRankValues Is Nothing Then
            LoadXLSRankingValues()
            WriteToLog("*****************LOADED*************************")
            WriteToLog("************************************************")
        End If
        Dim iSymIdx As Integer = -1
        If SavedSymbols.ContainsKey(sSym) Then
            iSymIdx = SavedSymbols.Item(sSym)
        Else
            ' Nothing for a Decimal return is 0, which GetRankingValue treats as "no ranking" and
            ' uses to disable trading.
            Return Nothing
        End If

        Dim dRV As Decimal = GetRankValue(iSymIdx, dKey)
        WriteToLog("Get " & sSym & vbTab & iSymIdx.ToString & vbTab & dKey.ToShortDateString & vbTab & dRV.ToString)
        Return dRV
    End Function

    ''' <summary>
    ''' Returns the value in effect on dKey: an exact date match, else the latest earlier entry,
    ''' else the last entry. For example, with dates 1, 3 and 5 and the cursor at 0, key 4 sees 3
    ''' (less, so it continues), then 5 (greater), so it sets the cursor to 1 and returns the value
    ''' dated 3. Because the search only moves forward, a key earlier than the cursor's date returns
    ''' 0.
    ''' </summary>
    Private Function GetRankValue(ByVal iIdx As Integer, ByVal dKey As DateTime) As Decimal
        Dim iLastIdx As Integer = mRankValues(iIdx).iLastReferenced
        If mRankValues(iIdx).rv(iLastIdx).rDate > dKey Then
            Return 0
        ElseIf mRankValues(iIdx).rv(iLastIdx).rDate = dKey Then
            Return mRankValues(iIdx).rv(iLastIdx).rValue
        Else
            'Search for next date
            For i1 As Integer = iLastIdx + 1 To mRankValues(iIdx).rv.Length - 1
                If mRankValues(iIdx).rv(i1).rDate > dKey Then
                    mRankValues(iIdx).iLastReferenced = i1 - 1
                    Return mRankValues(iIdx).rv(i1 - 1).rValue
                ElseIf mRankValues(iIdx).rv(i1).rDate = dKey Then
                    mRankValues(iIdx).iLastReferenced = i1
                    Return mRankValues(iIdx).rv(i1).rValue
                End If
            Next
        End If
        ' Reached when every remaining date is before dKey, so the last entry stays in effect.
        ' This relies on rv having been trimmed to its used length.
        mRankValues(iIdx).iLastReferenced = mRankValues(iIdx).rv.Length - 1
        Return mRankValues(iIdx).rv(mRankValues(iIdx).rv.Length - 1).rValue
    End Function

    ''' <summary>
    ''' Appends one row to the symbol's entry array, creating the symbol's slot on first sight. Both
    ''' arrays grow in steps of 200 and are trimmed after loading.
    ''' </summary>
    Private Sub AddSymbolRanking(ByVal sSymbol As String, ByVal dKey As DateTime, ByVal dCurrVal As Decimal)
        Dim iStartSymIdx As Integer = 0
        If Not SavedSymbols.ContainsKey(sSymbol) Then
            'New
            If mRankValues Is Nothing Then
                ReDim mRankValues(200)
            Else
                ' Count equals the next free slot, because every symbol added so far took one
                ' consecutive slot.
                iStartSymIdx = SavedSymbols.Count
                If iStartSymIdx >= mRankValues.Length Then
                    ReDim Preserve mRankValues(mRankValues.Length + 200)
                End If
            End If
            mRankValues(iStartSymIdx).iLastReferenced = 0
            mRankValues(iStartSymIdx).iRankCount = 1
            ReDim mRankValues(iStartSymIdx).rv(200)
            mRankValues(iStartSymIdx).rv(0).rDate = dKey
            mRankValues(iStartSymIdx).rv(0).rValue = dCurrVal
            SavedSymbols.Add(sSymbol, iStartSymIdx)
        Else
            Dim iSymIdx As Integer = SavedSymbols.Item(sSymbol)
            mRankValues(iSymIdx).iRankCount += 1
            ' ReDim (200) gives 201 slots. When the 202nd entry arrives, iRankCount 202 >= 201, so
            ' rv grows to 401 slots and the entry is written at index 201.
            If mRankValues(iSymIdx).iRankCount >= mRankValues(iSymIdx).rv.Length Then
                ReDim Preserve mRankValues(iSymIdx).rv(mRankValues(iSymIdx).rv.Length + 200)
            End If
            mRankValues(iSymIdx).rv(mRankValues(iSymIdx).iRankCount - 1).rDate = dKey
            mRankValues(iSymIdx).rv(mRankValues(iSymIdx).iRankCount - 1).rValue = dCurrVal
        End If
    End Sub

    ''' <summary>
    ''' Extracts every entry of the archive into sOutPath and throws on unlock, open or extraction
    ''' failure.
    ''' </summary>
    Private Sub UnZipfile(ByVal sZipfile As String, ByVal sOutPath As String)
        Using oZip As New Zip()

            Dim bSuccess As Boolean = oZip.UnlockComponent("YOUR-CHILKAT-UNLOCK-CODE")
            If (bSuccess <> True) Then
                Throw New Exception(My.Resources.STR_ZIP_COMPONENT_ACCESS)
            End If

            bSuccess = oZip.OpenZip(sZipfile)
            If (bSuccess <> True) Then
                Throw New Exception(String.Format(My.Resources.STR_PARAM_UNABLE_TO_LOAD, sZipfile))
            End If

            Dim numFilesUnzipped As Integer = oZip.Unzip(sOutPath)
            If (numFilesUnzipped < 0) Then
                Throw New Exception(String.Format(My.Resources.STR_PARAM_UNABLE_TO_PROCESS, sZipfile))
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Loads the first worksheet and fills mRankValues through AddSymbolRanking. The file extension
    ''' decides between the two load paths.
    ''' </summary>
    Private Sub LoadXLSRankingValues()
        Dim oXLSDoc As New GemBox.Spreadsheet.ExcelFile
        Try
            If sFileName.Trim = String.Empty Then
                Throw New Exception(My.Resources.STR_PARAM_XLS_NAME_MISSING)
            End If
            If Not System.IO.File.Exists(sFileName) Then
                Throw New Exception(String.Format(My.Resources.STR_PARAM_XLS_NAME_DOES_NOT_EXIST, sFileName))
            End If
            Dim bXLSX As Boolean = False
            ' Only the text after the last dot is compared, case-insensitively, so a name with no
            ' dot loads as .xls.
            Dim sParts() As String = sFileName.Split(".")
            If sParts.Length > 1 Then
                If sParts(sParts.Length - 1).ToUpper.Equals("XLSX") Then
                    bXLSX = True
                End If
            End If
            If bXLSX Then
                'Create a temporary folder in the system's temp directory.
                Dim sTempFileName As String = System.IO.Path.GetTempFileName()
                ' The directory name is the temp file's path minus ".tmp", so it sits beside the
                ' temp file and is unique with it.
                Dim sTempFilePath As String = sTempFileName.Replace(".tmp", "")
                If Not System.IO.Directory.Exists(sTempFilePath) Then
                    System.IO.Directory.CreateDirectory(sTempFilePath)
                End If
                Try
                    UnZipfile(sFileName, sTempFilePath)

                    oXLSDoc.LoadXlsxFromDirectory(sTempFilePath, GemBox.Spreadsheet.XlsxOptions.None)
                Catch ex As Exception
                    Throw New Exception(String.Format(My.Resources.STR_PARAM_UNABLE_TO_LOAD, sFileName) & vbCrLf & ex.Message)
                Finally
                    Try
                        ' The temp file and the folder named after it are removed whether the load
                        ' succeeds or fails, and delete errors are ignored so they do not replace
                        ' the load result.
                        System.IO.File.Delete(sTempFileName)
                        System.IO.Directory.Delete(sTempFilePath, True)
                    Catch e As Exception
                        'ignore
                    End Try
                End Try
            Else
                oXLSDoc.LoadXls(sFileName)
            End If
        Catch ex As Exception
            Throw New Exception(String.Format(My.Resources.STR_PARAM_UNABLE_TO_LOAD, sFileName) & vbCrLf & ex.Message)
        End Try
        Dim iCDateIdx As Integer = 0
        Dim iCSymbolIdx As Integer = 0
        Dim iCValueIdx As Integer = 0
        Try
            ' Each configured column name is resolved against worksheet 0. A failure is reported
            ' with the name of the parameter that held the bad value.
            iCDateIdx = oXLSDoc.Worksheets(0).Columns.Item(sDateColumn).Cells.FirstColumnIndex
        Catch ex As Exception
            Throw New Exception(String.Format("Ranking parameter DateColumn contains an invalid value ({0}). Backtest cannot be completed.", sDateColumn))
        End Try
        Try
            iCSymbolIdx = oXLSDoc.Worksheets(0).Columns.Item(sSymbolColumn).Cells.FirstColumnIndex
        Catch ex As Exception
            Throw New Exception(String.Format("Ranking parameter SymbolColumn contains an invalid value ({0}). Backtest cannot be completed.", sSymbolColumn))
        End Try
        Try
            iCValueIdx = oXLSDoc.Worksheets(0).Columns.Item(sValueColumn).Cells.FirstColumnIndex
        Catch ex As Exception
            Throw New Exception(String.Format("Ranking parameter RankingColumn contains an invalid value ({0}). Backtest cannot be completed.", sValueColumn))
        End Try

        Dim oWS As GemBox.Spreadsheet.ExcelWorksheet
        Dim oCell As GemBox.Spreadsheet.ExcelCell
        Try
            oWS = oXLSDoc.Worksheets(0)
            Dim rowscount As Integer = oWS.Rows.Count
            Dim sDate As String = ""
            Dim dKey As New DateTime
            Dim sSymbol As String = ""
            Dim sValue As String = ""
            Dim dCurrVal As Decimal = 0
            ' Rows with an empty date cell are skipped. A row whose date or value will not
            ' convert, or whose symbol or value cell is empty, throws inside the inner Try blocks
            ' and is dropped silently, so headers and blank lines need no special handling.
            For i = 0 To rowscount - 1
                oCell = oWS.Cells(i, iCDateIdx)
                If Not oCell.Value Is Nothing Then
                    sDate = oCell.Value.ToString.Trim
                    If sDate <> "" Then
                        Try
                            dKey = CDate(sDate)
                            sSymbol = oWS.Cells(i, iCSymbolIdx).Value.ToString.Trim
                            sValue = oWS.Cells(i, iCValueIdx).Value.ToString.Trim
                            Try
                                dCurrVal = CDec(sValue)
                                AddSymbolRanking(sSymbol, dKey, dCurrVal)
                            Catch ex As Exception

                            End Try
                        Catch ex As Exception

                        End Try
                    End If
                End If
            Next
        Catch ex As Exception
            Throw New Exception(String.Format(My.Resources.STR_PARAM_UNABLE_TO_PROCESS, sFileName))
        End Try
        ' Shrinks both array levels to their used lengths. Without trimming rv, the unused default
        ' slots past iRankCount would be found by GetRankValue's last-entry fallback, which would
        ' return 0 instead of the real last value.
        ReDim Preserve mRankValues(SavedSymbols.Count - 1)
        Dim iIdx As Integer = 0
        ' The loop only counts symbols; because slots were assigned in order, index iIdx visits
        ' every used slot once.
        For Each key As String In SavedSymbols.Keys
            ReDim Preserve mRankValues(iIdx).rv(mRankValues(iIdx).iRankCount - 1)
            iIdx += 1
        Next
    End Sub

    ''' <summary>
    ''' Returns the worst possible value for the ranking direction and disables trading when there
    ''' is no price data or the looked-up value is 0. Otherwise it returns the value and disables
    ''' trading when the value is on the wrong side of dRankLimit.
    ''' </summary>
    Public Overrides Function GetRankingValue() As Double
        If prc Is Nothing Then
            TradingEnabled = False
            If HighValuesAreBetter Then
                Return Double.MinValue
            Else
                Return Double.MaxValue
            End If
        End If
        Dim dt As DateTime = PriceDate()
        dRankValue = GetSavedSymbolRanking(InstRec.Symbol, dt)
        ' A genuine ranking of 0 in the sheet is treated the same as a missing symbol or date.
        If dRankValue = 0 Then
            TradingEnabled = False
            If HighValuesAreBetter Then
                Return Double.MinValue
            Else
                Return Double.MaxValue
            End If
        End If
        ' For example, with high values better and a limit of 5, a value of 3 disables trading but
        ' is still returned for ranking. With the default limit of 0, only negative values are cut
        ' off in this direction.
        If HighValuesAreBetter Then
            If dRankLimit > dRankValue Then
                TradingEnabled = False
            End If
        Else
            If dRankLimit < dRankValue Then
                TradingEnabled = False
            End If
        End If
        If QALog Then
            WriteToQALog("**** XLSRanking RankValue for " & _
                             InstRec.Symbol & _
                             " on " & _
                             dt.ToString("yyyyMMdd HHmm") & _
                             "=" & _
                             dRankValue.ToString & " on bar " & BarNumber.ToString)
            WriteToQALog("Trading Enabled=" & bAllowTrading.ToString)
            WriteToQALog("")
        End If
        Return dRankValue
    End Function

    ''' <summary>
    ''' Re-reads the parameters. The file is loaded only once, when mRankValues is first needed, so
    ''' a changed file name takes effect only if mRankValues is still Nothing.
    ''' </summary>
    Protected Overrides Sub RecalcControlVariables()
        sFileName = GetParameterValue("FileName")
        sSymbolColumn = GetParameterValue("SymbolColumn")
        sDateColumn = GetParameterValue("DateColumn")
        sValueColumn = GetParameterValue("RankingColumn")
        dRankLimit = GetParameterNumericValue("RankValueLimit")
        HistoricalBars = 10
        RankHighToLow = GetParameterBooleanValue("RankHighToLow")
    End Sub

    ''' <summary>
    ''' Registers the parameters and their defaults: symbol in column A, date in B, ranking in G,
    ''' and a limit of 0.
    ''' </summary>
    Protected Overrides Sub SetInitialValues()
        GemBox.Spreadsheet.SpreadsheetInfo.SetLicense("YOUR-GEMBOX-LICENSE-KEY")
        StrategyName = My.Resources.STR_STRATEGY_NAME_XLS_RANKING_IMPORT
        StrategyDescription = My.Resources.STR_STRATEGY_DESC_XLS_RANKING_IMPORT
        LogFileName = "XLSRanking.log"
        AddParameter("FileName", exParamType.Str, My.Resources.STR_PARAM_DESC_FILE_NAME, "")
        AddParameter("SymbolColumn", exParamType.Str, My.Resources.STR_PARAM_DESC_SYMBOL_COLUMN, "A")
        AddParameter("DateColumn", exParamType.Str, My.Resources.STR_PARAM_DESC_DATE_COLUMN, "B")
        AddParameter("RankingColumn", exParamType.Str, My.Resources.STR_PARAM_DESC_RANKING_COLUMN, "G")
        AddParameter("RankHighToLow", exParamType.Boolean, My.Resources.STR_PARAM_DESC_RANK_HIGH_TO_LOW, "False")
        AddParameter("RankValueLimit", exParamType.Numeric, My.Resources.STR_PARAM_DESC_RANK_VALUE_LIMIT, 0)
    End Sub

    Public Overrides ReadOnly Property TraceValues() As pmInterface.pmExData.exTraceValue()
        Get
            ' The trace list is cleared and rebuilt on every read, so it reflects the last
            ' GetRankingValue call.
            ClearTraceValues()
            AddTraceValue("RankValue", dRankValue.ToString)
            AddTraceValue("TradingEnabled", bAllowTrading.ToString)
            Return tv
        End Get
    End Property

End Class
