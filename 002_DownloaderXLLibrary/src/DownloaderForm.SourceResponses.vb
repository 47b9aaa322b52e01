' Turns server responses for historical quotes, dividends and option chains into two-dimensional
' Object arrays, writes them to worksheets and then moves the ticker sequence forward. Each
' Process…Response handler reads one response and calls a Build… method. It resolves the target
' sheet with ResolveSheetName, calls a Create…Sheet method when _appendToSheet is set, and hands
' the array and a heading to WriteDataToSheet. The array builders share one layout: row 0 holds
' captions, each later row holds one item, and only fields whose message text appears in
' FieldsOutputToSheet become columns, in a fixed order. Each builder also refills the shared
' _columnHeaders list and returns Nothing on any exception. Every handler increments indexTicker
' and calls ProcessNextTicker after a normal run and in its Catch, except the CBOE branch that
' finds no options.
Imports DownloaderXLLibrary.DownloaderXLManager
Imports AxdlLibrary
Imports AxdlLibrary.Api
Imports AxdlLibrary.Api.Data
Imports AxdlLibrary.Api.Responses
Imports AxdlLibrary.Common
Imports AxdlLibrary.DLHMath
Imports AxdlLibrary.EncryptData

Namespace DownloaderXLLibrary
Partial Public Class DownloaderForm
    Inherits Form

    ''' <summary>
    '''     Формирует массив данных для дальнейшей передачи на лист
    ''' </summary>
    ''' <param name="historicalData">Исторические данные компании</param>
    ''' <returns>Массив данных</returns>
    Private Function BuildYahooHistoryArray(ByRef historicalData As YahooHistoricalData) As Object
        ' A field becomes a column only when the text Message.Get returns for its key is found in
        ' FieldsOutputToSheet. The same seven keys are tested in the same order three times: to
        ' count columns, to write captions and to write values. Adding or reordering a field means
        ' editing all three blocks alike, or captions and values drift apart.
        Try
            ' colVoluem starts at -1 and ends as the last column index, one less than the number
            ' of selected fields. With date, close and volume selected it ends at 2. colDate is
            ' the running column cursor and rowArr the row cursor.
            Dim colVoluem As Integer = -1
            Dim colDate As Integer = -1
            Dim rowArr As Integer = 0
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00331", String))) <> -1 Then colVoluem += 1
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00332", String))) <> -1 Then colVoluem += 1
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00333", String))) <> -1 Then colVoluem += 1
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00334", String))) <> -1 Then colVoluem += 1
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00335", String))) <> -1 Then colVoluem += 1
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00336", String))) <> -1 Then colVoluem += 1
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00337", String))) <> -1 Then colVoluem += 1
            ' VB array bounds are upper bounds, so this gives Count + 1 rows (row 0 for captions,
            ' rows 1 to Count for items) and colVoluem + 1 columns. For example, 250 quotes with 3
            ' selected fields give a 251 by 3 array.
            Dim arr(historicalData.ParameterList.Count, colVoluem) As Object
            ' typeData is the Key_00338 text followed by one "0" per decimal place, so
            ' _decimalPlaces = 2 appends "00". It is the entry recorded for every price-like
            ' column.
            Dim typeData As String = Message.Get(CType("Key_00338", String)) & New String("0"c, CType(_decimalPlaces, Integer))
            Dim dirData As Integer = 0
            ' _columnHeaders is rebuilt with one entry per output column, in column order:
            ' Key_00348 for the date column, Key_00352 for the volume column and typeData for the
            ' others. After this call it describes this array only.
            _columnHeaders.Clear()
            ' Row 0 receives each selected column's caption, taken from the Res_ key paired with
            ' that field.
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00331", String))) <> -1 Then
                colDate += 1
                arr(rowArr, colDate) = Message.Get(CType("Res_00009", String))
                _columnHeaders.Add(Message.Get(CType("Key_00348", String)))
            End If
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00332", String))) <> -1 Then
                colDate += 1
                arr(rowArr, colDate) = Message.Get(CType("Res_00010", String))
                _columnHeaders.Add(typeData)
            End If
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00333", String))) <> -1 Then
                colDate += 1
                arr(rowArr, colDate) = Message.Get(CType("Res_00012", String))
                _columnHeaders.Add(typeData)
            End If
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00334", String))) <> -1 Then
                colDate += 1
                arr(rowArr, colDate) = Message.Get(CType("Res_00014", String))
                _columnHeaders.Add(typeData)
            End If
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00335", String))) <> -1 Then
                colDate += 1
                arr(rowArr, colDate) = Message.Get(CType("Res_00016", String))
                _columnHeaders.Add(typeData)
            End If
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00336", String))) <> -1 Then
                colDate += 1
                arr(rowArr, colDate) = Message.Get(CType("Res_00018", String))
                _columnHeaders.Add(Message.Get(CType("Key_00352", String)))
            End If
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00337", String))) <> -1 Then
                colDate += 1
                arr(rowArr, colDate) = Message.Get(CType("Res_00020", String))
                _columnHeaders.Add(typeData)
            End If
            ' Fixes where the first item lands and which way rows advance. FBT starts the cursor
            ' at 0 and steps +1, so items fill rows 1 to Count in list order. FTB starts at Count
            ' + 1 and steps -1, so with Count = 3 the items go to rows 3, 2, 1 and the list
            ' appears reversed under the caption row.
            Select Case DirectionOfData
                Case TypeDirectionOfData.FBT
                    dirData = 1
                    rowArr = 0
                Case TypeDirectionOfData.FTB
                    dirData = -1
                    rowArr = historicalData.ParameterList.Count + 1
            End Select
            ' The row cursor moves before each write, which is why starting at 0 or at Count + 1
            ' keeps row 0 free for captions. colDate is reset for each item so its values line up
            ' under the captions written above.
            For Each t In historicalData.ParameterList
                rowArr += dirData
                colDate = -1
                If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00331", String))) <> -1 Then
                    colDate += 1
                    arr(rowArr, colDate) = t.QuoteDate
                End If
                If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00332", String))) <> -1 Then
                    colDate += 1
                    arr(rowArr, colDate) = t.Open
                End If
                If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00333", String))) <> -1 Then
                    colDate += 1
                    arr(rowArr, colDate) = t.High
                End If
                If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00334", String))) <> -1 Then
                    colDate += 1
                    arr(rowArr, colDate) = t.Low
                End If
                If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00335", String))) <> -1 Then
                    colDate += 1
                    arr(rowArr, colDate) = t.Close
                End If
                If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00336", String))) <> -1 Then
                    colDate += 1
                    arr(rowArr, colDate) = t.Volume
                End If
                If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00337", String))) <> -1 Then
                    colDate += 1
                    arr(rowArr, colDate) = t.AdjClose
                End If
            Next t
            Return arr
        Catch e As Exception
            ' Any error, for example a null historicalData or ParameterList, ends the build and
            ' returns Nothing rather than a partly filled array.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    '''     Загружает исторические данные компании Google
    '''     Процедура предназначена для работы в асинхронном методе
    '''     на основании успешного ответа от сервера
    ''' </summary>
    ''' <param name="response">Ответ сервера с историческими данными</param>
    Private Sub ProcessGoogleHistoricalResponse(ByRef response As LoadGoogleHistoricalDataResponse)
        ' Any failure is shown in a message box titled by Key_00316, and the download then moves
        ' on to the next ticker.
        Try
            ' A builder failure returns Nothing, and casting Nothing to Object(,) does not throw.
            ' A failed build therefore does not reach the Catch here and is passed on to
            ' WriteDataToSheet as Nothing.
            Dim arr = CType(BuildGoogleHistoryArray(response.HistoricalData), Object(,))
            ' The sheet name comes from the ticker in the response. When _appendToSheet is set,
            ' CreateMacrosSheet runs for that sheet before anything is written to it.
            Dim sheetName = ResolveSheetName(response.HistoricalData.TickerName)
            If _appendToSheet Then CreateMacrosSheet(sheetName, response.HistoricalData.TickerName)
            ' The heading joins the Key_00302 text, the ticker, TextSheetAdd, the current date and
            ' time in general format, TextSheetAddend2 and the data source name. Unlike the PIFIN
            ' and dividend headings, it has no TitleTicker.
            Dim heading =
                Message.Get("Key_00302") & response.HistoricalData.TickerName & Message.Get("TextSheetAdd") &
                FormatDateTime(Now(), DateFormat.GeneralDate) & Message.Get("TextSheetAddend2") & NameDataCource
            ' The three Nothing arguments leave the optional lists unset. The final False is the
            ' same flag that the option-chain writes pass as True.
            WriteDataToSheet(sheetName, arr, addressOutput, heading, Nothing, Nothing, Nothing, False)
            ' DoEvents lets the form handle pending messages before the next ticker is started.
            Application.DoEvents()
            ' The counter is incremented before ProcessNextTicker is called, both here and in the
            ' Catch, so each handled response advances indexTicker once.
            indexTicker += 1
            ProcessNextTicker()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Message.Get(CType("Key_00316", String)))
            indexTicker += 1
            ProcessNextTicker()
        End Try
    End Sub

    ''' <summary>
    '''     Формирует массив данных для дальнейшей передачи на лист
    ''' </summary>
    ''' <param name="historicalData">Исторические данные компании</param>
    ''' <returns>Массив данных</returns>
    Private Function BuildGoogleHistoryArray(ByRef historicalData As GoogleHistoricalData) As Object
        ' Same counting, caption, header and direction rules as BuildYahooHistoryArray, applied to
        ' GoogleHistoricalData.
        Try
            Dim colVoluem As Integer = -1
            Dim colDate As Integer = -1
            Dim rowArr As Integer = 0
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00331", String))) <> -1 Then colVoluem += 1
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00332", String))) <> -1 Then colVoluem += 1
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00333", String))) <> -1 Then colVoluem += 1
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00334", String))) <> -1 Then colVoluem += 1
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00335", String))) <> -1 Then colVoluem += 1
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00336", String))) <> -1 Then colVoluem += 1
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00337", String))) <> -1 Then colVoluem += 1
            ' Same bounds rule: captions in row 0 plus one row per item. A list of 10 quotes with
            ' all seven fields selected gives an 11 by 7 array.
            Dim arr(historicalData.ParameterList.Count, colVoluem) As Object
            Dim typeData As String = Message.Get(CType("Key_00338", String)) & New String("0"c, CType(_decimalPlaces, Integer))
            Dim dirData As Integer = 0
            ' Rebuilt here, so _columnHeaders now reflects the Google array's columns.
            _columnHeaders.Clear()
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00331", String))) <> -1 Then
                colDate += 1
                arr(rowArr, colDate) = Message.Get(CType("Res_00009", String))
                _columnHeaders.Add(Message.Get(CType("Key_00348", String)))
            End If
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00332", String))) <> -1 Then
                colDate += 1
                arr(rowArr, colDate) = Message.Get(CType("Res_00010", String))
                _columnHeaders.Add(typeData)
            End If
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00333", String))) <> -1 Then
                colDate += 1
                arr(rowArr, colDate) = Message.Get(CType("Res_00012", String))
                _columnHeaders.Add(typeData)
            End If
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00334", String))) <> -1 Then
                colDate += 1
                arr(rowArr, colDate) = Message.Get(CType("Res_00014", String))
                _columnHeaders.Add(typeData)
            End If
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00335", String))) <> -1 Then
                colDate += 1
                arr(rowArr, colDate) = Message.Get(CType("Res_00016", String))
                _columnHeaders.Add(typeData)
            End If
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00336", String))) <> -1 Then
                colDate += 1
                arr(rowArr, colDate) = Message.Get(CType("Res_00018", String))
                _columnHeaders.Add(Message.Get(CType("Key_00352", String)))
            End If
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00337", String))) <> -1 Then
                colDate += 1
                arr(rowArr, colDate) = Message.Get(CType("Res_00020", String))
                _columnHeaders.Add(typeData)
            End If
            ' FBT fills rows upward from 1 in list order. FTB starts at Count + 1 and fills
            ' downward, reversing the list.
            Select Case DirectionOfData
                Case TypeDirectionOfData.FBT
                    dirData = 1
                    rowArr = 0
                Case TypeDirectionOfData.FTB
                    dirData = -1
                    rowArr = historicalData.ParameterList.Count + 1
            End Select
            ' Each element is converted to YahooHistoricalParameter before its fields are read, so
            ' the Google ParameterList must hold items that convert to that type. A failed
            ' conversion is caught below, and the whole result becomes Nothing.
            For Each t In historicalData.ParameterList
                rowArr += dirData
                colDate = -1
                If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00331", String))) <> -1 Then
                    colDate += 1
                    arr(rowArr, colDate) = (CType(t, YahooHistoricalParameter)).QuoteDate
                End If
                If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00332", String))) <> -1 Then
                    colDate += 1
                    arr(rowArr, colDate) = (CType(t, YahooHistoricalParameter)).Open
                End If
                If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00333", String))) <> -1 Then
                    colDate += 1
                    arr(rowArr, colDate) = (CType(t, YahooHistoricalParameter)).High
                End If
                If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00334", String))) <> -1 Then
                    colDate += 1
                    arr(rowArr, colDate) = (CType(t, YahooHistoricalParameter)).Low
                End If
                If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00335", String))) <> -1 Then
                    colDate += 1
                    arr(rowArr, colDate) = (CType(t, YahooHistoricalParameter)).Close
                End If
                If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00336", String))) <> -1 Then
                    colDate += 1
                    arr(rowArr, colDate) = (CType(t, YahooHistoricalParameter)).Volume
                End If
                If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00337", String))) <> -1 Then
                    colDate += 1
                    arr(rowArr, colDate) = (CType(t, YahooHistoricalParameter)).AdjClose
                End If
            Next t
            Return arr
        Catch e As Exception
            ' Returns Nothing on any error, and ProcessGoogleHistoricalResponse casts that result
            ' without checking it.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    '''     Загружает исторические данные компании ПИФИН
    '''     Процедура предназначена для работы в асинхронном методе
    '''     на основании успешного ответа от сервера
    ''' </summary>
    ''' <param name="response">Ответ сервера</param>
    Private Sub ProcessPifinHistoricalResponse(ByRef response As LoadPIFINHistoricalDataResponse)
        ' Any failure is shown in a message box titled by Key_00316, and the download then moves
        ' on to the next ticker.
        Try
            ' The PIFIN response carries its data in PIFINHistoricalData rather than
            ' HistoricalData. It is read once into a local and used for the array, the sheet name
            ' and the heading.
            Dim historicalData = response.PIFINHistoricalData
            Dim arr = CType(BuildPifinHistoryArray(historicalData), Object(,))
            Dim sheetName = ResolveSheetName(historicalData.TickerName)
            ' As with Google data, the macros sheet is created before the write, and only when
            ' _appendToSheet is set.
            If _appendToSheet Then CreateMacrosSheet(sheetName, historicalData.TickerName)
            ' This heading inserts TitleTicker between the TextSheetAdd text and the current date
            ' and time.
            Dim heading =
                Message.Get("Key_00302") & historicalData.TickerName & Message.Get("TextSheetAdd") & TitleTicker &
                FormatDateTime(Now(), DateFormat.GeneralDate) & Message.Get("TextSheetAddend2") & NameDataCource
            WriteDataToSheet(sheetName, arr, addressOutput, heading, Nothing, Nothing, Nothing, False)
            Application.DoEvents()
            indexTicker += 1
            ProcessNextTicker()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Message.Get(CType("Key_00316", String)))
            indexTicker += 1
            ProcessNextTicker()
        End Try
    End Sub

    ''' <summary>
    '''     Формирует массив данных для дальнейшей передачи на лист
    ''' </summary>
    ''' <param name="historicalData">Исторические данные компании</param>
    ''' <returns>Массив данных</returns>
    Private Function BuildPifinHistoryArray(ByRef historicalData As PIFINHistoricalData) As Object
        ' Same shape as the Google builder, except the seventh selectable field is Key_00724
        ' (caption Res_00024, value OpenInterest) instead of Key_00337.
        Try
            Dim colVoluem As Integer = -1
            Dim colDate As Integer = -1
            Dim rowArr As Integer = 0
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00331", String))) <> -1 Then _
                colVoluem += 1
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00332", String))) <> -1 Then _
                colVoluem += 1
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00333", String))) <> -1 Then _
                colVoluem += 1
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00334", String))) <> -1 Then _
                colVoluem += 1
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00335", String))) <> -1 Then _
                colVoluem += 1
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00336", String))) <> -1 Then _
                colVoluem += 1
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00724", String))) <> -1 Then _
                colVoluem += 1
            ' One caption row plus one row per PIFIN item. Columns follow the fields selected
            ' among the seven keys tested above.
            Dim arr(historicalData.ParameterList.Count, colVoluem) As Object
            Dim typeData As String = Message.Get(CType("Key_00338", String)) & New String("0"c, CType(_decimalPlaces, Integer))
            Dim dirData As Integer = 0
            _columnHeaders.Clear()
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00331", String))) <> -1 Then
                colDate += 1
                arr(rowArr, colDate) = Message.Get(CType("Res_00009", String))
                _columnHeaders.Add(Message.Get(CType("Key_00348", String)))
            End If
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00332", String))) <> -1 Then
                colDate += 1
                arr(rowArr, colDate) = Message.Get(CType("Res_00010", String))
                _columnHeaders.Add(typeData)
            End If
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00333", String))) <> -1 Then
                colDate += 1
                arr(rowArr, colDate) = Message.Get(CType("Res_00012", String))
                _columnHeaders.Add(typeData)
            End If
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00334", String))) <> -1 Then
                colDate += 1
                arr(rowArr, colDate) = Message.Get(CType("Res_00014", String))
                _columnHeaders.Add(typeData)
            End If
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00335", String))) <> -1 Then
                colDate += 1
                arr(rowArr, colDate) = Message.Get(CType("Res_00016", String))
                _columnHeaders.Add(typeData)
            End If
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00336", String))) <> -1 Then
                colDate += 1
                arr(rowArr, colDate) = Message.Get(CType("Res_00018", String))
                _columnHeaders.Add(Message.Get(CType("Key_00352", String)))
            End If
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00724", String))) <> -1 Then
                colDate += 1
                arr(rowArr, colDate) = Message.Get(CType("Res_00024", String))
                _columnHeaders.Add(typeData)
            End If
            ' Direction handling is identical to the other builders: FBT keeps list order from row
            ' 1, and FTB fills from row Count downward.
            Select Case DirectionOfData
                Case TypeDirectionOfData.FBT
                    dirData = 1
                    rowArr = 0
                Case TypeDirectionOfData.FTB
                    dirData = -1
                    rowArr = historicalData.ParameterList.Count + 1
            End Select
            ' The first six fields are read through a YahooHistoricalParameter conversion and
            ' OpenInterest through a PIFINHistoricalParameter conversion. Each element must
            ' convert to both types, or the Catch returns Nothing for the whole array.
            For Each t In historicalData.ParameterList
                rowArr += dirData
                colDate = -1
                If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00331", String))) <> -1 Then
                    colDate += 1
                    arr(rowArr, colDate) = (CType(t, YahooHistoricalParameter)).QuoteDate
                End If
                If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00332", String))) <> -1 Then
                    colDate += 1
                    arr(rowArr, colDate) = (CType(t, YahooHistoricalParameter)).Open
                End If
                If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00333", String))) <> -1 Then
                    colDate += 1
                    arr(rowArr, colDate) = (CType(t, YahooHistoricalParameter)).High
                End If
                If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00334", String))) <> -1 Then
                    colDate += 1
                    arr(rowArr, colDate) = (CType(t, YahooHistoricalParameter)).Low
                End If
                If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00335", String))) <> -1 Then
                    colDate += 1
                    arr(rowArr, colDate) = (CType(t, YahooHistoricalParameter)).Close
                End If
                If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00336", String))) <> -1 Then
                    colDate += 1
                    arr(rowArr, colDate) = (CType(t, YahooHistoricalParameter)).Volume
                End If
                If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00724", String))) <> -1 Then
                    colDate += 1
                    arr(rowArr, colDate) = (CType(t, PIFINHistoricalParameter)).OpenInterest
                End If
            Next t
            Return arr
        Catch e As Exception
            ' Any error discards the partial array and returns Nothing to the caller, which casts
            ' it unchecked.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    '''     Загружает дивиденды компании Yahoo
    '''     Процедура предназначена для работы в асинхронном методе
    '''     на основании успешного ответа от сервера
    ''' </summary>
    ''' <param name="response">Ответ сервера</param>
    Private Sub ProcessYahooDividendsResponse(ByRef response As LoadYahooDividendsDataResponse)
        ' A null dividend object and an empty dividend list produce the same text in the output
        ' area instead of a sheet. That text names _baseSymbol, which is available even when
        ' yahooDiv is Nothing.
        Try
            Dim yahooDiv = response.YahooDividendData
            Dim textMessage As String = Nothing
            If yahooDiv Is Nothing Then
                ' The message joins textDividendDataUnavailable, the Key_00299 text, _baseSymbol,
                ' the source name, and the start and end dates converted with CStr.
                textMessage =
                    DownloaderXLManager.textDividendDataUnavailable & Message.Get("Key_00299") & Me._baseSymbol &
                    Message.Get("TextSheetAddend2") & Me.NameDataCource & Message.Get("TextStartDate") &
                    CStr(startDate) & Message.Get("TextEndDate") & CStr(endDate)
                WriteOutput(textMessage)
            Else
                ' Reached only when yahooDiv exists, so reading Dividends.Count here cannot fail
                ' on a null yahooDiv.
                If (yahooDiv.Dividends.Count = 0) Then
                    textMessage =
                        DownloaderXLManager.textDividendDataUnavailable & Message.Get("Key_00299") & Me._baseSymbol &
                        Message.Get("TextSheetAddend2") & Me.NameDataCource & Message.Get("TextStartDate") &
                        CStr(startDate) & Message.Get("TextEndDate") & CStr(endDate)
                    WriteOutput(textMessage)
                Else
                    ' Only a non-empty list is turned into an array. The dividend sheet gets
                    ' CreateMacrosDividendsSheet rather than CreateMacrosSheet.
                    Dim arr = CType(BuildDividendArray(yahooDiv), Object(,))
                    Dim sheetName = ResolveSheetName(yahooDiv.TickerName)
                    If _appendToSheet Then CreateMacrosDividendsSheet(sheetName, yahooDiv.TickerName)
                    ' Same heading layout as the PIFIN one, including TitleTicker, built from the
                    ' ticker name carried in the dividend data.
                    textMessage =
                        Message.Get("Key_00302") & yahooDiv.TickerName & Message.Get("TextSheetAdd") & TitleTicker &
                        FormatDateTime(Now(), DateFormat.GeneralDate) & Message.Get("TextSheetAddend2") & NameDataCource
                    WriteDataToSheet(sheetName, arr, addressOutput, textMessage, Nothing, Nothing, Nothing, False)
                End If
            End If
            ' Reached on all three paths (null data, empty list and written sheet), so every
            ' ticker without an exception advances exactly once.
            Application.DoEvents()
            indexTicker += 1
            ProcessNextTicker()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Message.Get(CType("Key_00316", String)))
            indexTicker += 1
            ProcessNextTicker()
        End Try
    End Sub

    ''' <summary>
    '''     Формирует массив дивидендов
    ''' </summary>
    ''' <param name="dividends">Дивиденды компании</param>
    ''' <returns>Массив данных</returns>
    Private Function BuildDividendArray(ByRef dividends As YahooDividendData) As Object
        ' Only two columns are possible: date (Key_00331) and dividend amount (Key_00725, caption
        ' Res_00026). With both selected, colVoluem ends at 1.
        Try
            Dim colVoluem As Integer = -1
            Dim colDate As Integer = -1
            Dim rowArr As Integer = 0
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00331", String))) <> -1 Then _
                colVoluem += 1
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00725", String))) <> -1 Then _
                colVoluem += 1
            ' Captions go in row 0 and one dividend in each row after it. For example, 4 dividends
            ' with both fields selected give a 5 by 2 array.
            Dim arr(dividends.Dividends.Count, colVoluem) As Object
            Dim typeData As String = Message.Get(CType("Key_00338", String)) & New String("0"c, CType(_decimalPlaces, Integer))
            Dim dirData As Integer = 0
            ' _columnHeaders ends with at most two entries: Key_00348 for the date and typeData
            ' for the amount.
            _columnHeaders.Clear()
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00331", String))) <> -1 Then
                colDate += 1
                arr(rowArr, colDate) = Message.Get(CType("Res_00009", String))
                _columnHeaders.Add(Message.Get(CType("Key_00348", String)))
            End If
            If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00725", String))) <> -1 Then
                colDate += 1
                arr(rowArr, colDate) = Message.Get(CType("Res_00026", String))
                _columnHeaders.Add(typeData)
            End If
            ' FBT writes dividends from row 1 in list order. FTB starts at Count + 1 and steps
            ' back, so the last dividend lands in row 1.
            Select Case DirectionOfData
                Case TypeDirectionOfData.FBT
                    dirData = 1
                    rowArr = 0
                Case TypeDirectionOfData.FTB
                    dirData = -1
                    rowArr = dividends.Dividends.Count + 1
            End Select
            ' Each item is converted to YahooDividend before its date and amount are read. A
            ' failed conversion is caught and the whole result becomes Nothing.
            For Each t In dividends.Dividends
                rowArr += dirData
                colDate = -1
                If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00331", String))) <> -1 Then
                    colDate += 1
                    arr(rowArr, colDate) = (CType(t, YahooDividend)).DividendDate
                End If
                If FieldsOutputToSheet.IndexOf(Message.Get(CType("Key_00725", String))) <> -1 Then
                    colDate += 1
                    arr(rowArr, colDate) = (CType(t, YahooDividend)).Dividend
                End If
            Next t
            Return arr
        Catch e As Exception
            ' Returns Nothing on any error instead of a partial table.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    '''     Загружает опционы базового актива
    '''     Процедура предназначена для работы в асинхронном методе
    '''     на основании успешного ответа от сервера
    ''' </summary>
    ''' <param name="response">Ответ сервера с опционами базового актива</param>
    Private Sub ProcessCboeOptionDataResponse(ByRef response As LoadCBOEOptionDataResponse)
        Try
            ' Stock and its option lists are used without a null check. A null value throws, and
            ' the Catch below shows the message and advances the ticker.
            Dim cboeStock As CBOEStock = response.Stock
            ' And evaluates both counts, and the no-data report is made only when calls and puts
            ' are both empty. In that branch this method neither increments indexTicker nor calls
            ' ProcessNextTicker.
            If ((cboeStock.CallOptions.Count = 0) And (cboeStock.PutOptions.Count = 0)) Then
                ReportNoData()
            Else
                ' The summary table from BuildStockTable is written first, at addressOutput, with
                ' column 1 as its only entry in changeColumns.
                Dim arr = CType(BuildStockTable(cboeStock), Object(,))
                ' A non-null expiry suffix is appended to the _baseSymbol field itself, joined by
                ' My.Settings.SeparatorForOption. The field keeps the suffixed value after this
                ' method returns, and the sheet name and macros sheet both use it.
                If _expirySuffix Is Nothing Then
                Else
                    _baseSymbol = _baseSymbol & My.Settings.SeparatorForOption & _expirySuffix
                End If
                Dim sheetName = ResolveSheetName(_baseSymbol)
                ' This heading uses the stock's Name from the response, not the ticker, and has no
                ' date part.
                Dim heading =
                    Message.Get("Key_00302") & cboeStock.Name & Message.Get("TextSheetAddend2") & NameDataCource
                ' keyColumns and colorCodes stay empty until a branch below fills them.
                ' changeColumns is reused and cleared before each write that needs different
                ' entries.
                Dim keyColumns As New List(Of Integer)
                Dim colorCodes As New List(Of Integer)
                Dim changeColumns As New List(Of Integer)
                changeColumns.Clear()
                changeColumns.Add(1)
                WriteDataToSheet(sheetName, arr, addressOutput, heading, Nothing, Nothing, changeColumns, False)
                ' The option chain is built with the expiry suffix too, which is Nothing when no
                ' expiry was chosen.
                Dim arrOptions = CType(BuildOptionChainTable(cboeStock, _expirySuffix), Object(,))
                ' The option table's target address is read with CallByName. It takes the property
                ' named by the Key_00147 text, with arguments False, False, from the cell in row
                ' 3, column 1 of the addressOutput range. The result is converted to a string and
                ' used for every option write below.
                Dim optionTableAddress As String =
                        CStr(CallByName(MyExcelProperties.MyExcel.Range(addressOutput).Cells(3, 1),
                            Message.Get(CType("Key_00147", String)), CallType.Get, False, False))
                ' Runs after the stock summary is written and before the option table, using the
                ' possibly suffixed _baseSymbol.
                If _appendToSheet Then CreateMacrosOptionsSheet(sheetName, _baseSymbol)
                ' Classic view applies only when no expiry is chosen; with an expiry the Else
                ' branch below always sets the layout. Only the Classic call passes heading as
                ' the title; the other two pass Nothing.
                If _expirySuffix Is Nothing Then
                    If (_viewMode = TypeViewOptions.Classic) Then
                        Dim groupStarts As New List(Of Integer)
                        Dim groupEnds As New List(Of Integer)
                        ' groupStarts and groupEnds start empty and are handed to BuildGroupedRows, then
                        ' passed on to WriteDataToSheet. keyColumns is still empty in this branch.
                        Dim groupedRows = CType(BuildGroupedRows(arrOptions, groupStarts, groupEnds), ColumnDefinition())
                        ' BuildGroupedRows returns ColumnDefinition rows. BuildQuoteTable turns
                        ' them back into an Object(,) that replaces arrOptions, so the classic
                        ' sheet receives the regrouped table rather than the raw chain.
                        arrOptions = CType(BuildQuoteTable(groupedRows), Object(,))
                        ' The classic table marks columns 4 and 12, while the other two layouts
                        ' mark 4 and 13.
                        changeColumns.Clear()
                        changeColumns.Add(4)
                        changeColumns.Add(12)
                        ' This call takes a different argument list from the others: the heading,
                        ' then keyColumns, changeColumns, groupStarts and groupEnds, with no
                        ' trailing flag.
                        WriteDataToSheet(sheetName, arrOptions, optionTableAddress, heading, keyColumns, changeColumns, groupStarts, groupEnds)
                    Else
                        ' The non-classic branch and the expiry branch pass identical keyColumns,
                        ' colorCodes and changeColumns with True. A change to one must be copied
                        ' to the other to keep both layouts alike.
                        keyColumns.Clear()
                        keyColumns.Add(0)
                        keyColumns.Add(9)
                        colorCodes.Clear()
                        colorCodes.Add(32)
                        colorCodes.Add(34)
                        colorCodes.Add(3)
                        colorCodes.Add(34)
                        changeColumns.Clear()
                        changeColumns.Add(4)
                        changeColumns.Add(13)
                        ' The title is passed as Nothing here, so only the stock summary above
                        ' carries a heading on this sheet.
                        WriteDataToSheet(sheetName, arrOptions, optionTableAddress, Nothing, keyColumns, colorCodes, changeColumns, True)
                    End If
                Else
                    ' Same lists and flag as the non-classic branch without an expiry.
                    keyColumns.Clear()
                    keyColumns.Add(0)
                    keyColumns.Add(9)
                    colorCodes.Clear()
                    colorCodes.Add(32)
                    colorCodes.Add(34)
                    colorCodes.Add(3)
                    colorCodes.Add(34)
                    changeColumns.Clear()
                    changeColumns.Add(4)
                    changeColumns.Add(13)
                    WriteDataToSheet(sheetName, arrOptions, optionTableAddress, Nothing, keyColumns, colorCodes, changeColumns, True)
                End If
                ' Only the branch that found options reaches these lines. The Catch below advances
                ' the ticker on any exception.
                Application.DoEvents()
                indexTicker += 1
                ProcessNextTicker()
            End If
        Catch ex As Exception
            ' The error text is shown in a message box titled with the Key_00316 text, and the
            ' sequence then moves to the next ticker.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Message.Get(CType("Key_00316", String)))
            indexTicker += 1
            ProcessNextTicker()
        End Try
    End Sub
End Class
End Namespace
