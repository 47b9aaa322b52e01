' Writes VBA refresh macros into the code module of a user's worksheet and lists those macros
' back. Callers set the properties first (data source, output address, style, dates, fields,
' direction). They then call one of the three Create methods with a sheet tab name and a ticker.
' Each method builds a sub's source as text, quoting values through VbaText and naming the sub
' through ChangeCoding, then hands it to InsertMacroCode. InsertMacroCode finds the sheet's code
' module, removes any sub of the same name and appends the new one. RerurnListMacrosNameOnBook
' scans the active workbook's VBA project for subs whose name holds the "_A1" marker.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Vbe.Interop

Namespace DownloaderXLLibrary
    ''' <summary>
    ''' Holds one set of download settings; the Create methods read them at call time, so they must
    ''' be set before each call.
    ''' </summary>
    Public Class VBAMacrosSheet
        ''' <summary>
        ''' Serves as the index into DownloaderXLManager.ArrayDataSource for NameDataCource and is
        ''' written into the generated macros as a number.
        ''' </summary>
        Private _WebRequest As DownloaderXLManager.TypeWebRequest
        ''' <summary>
        ''' Copied into a string literal of the generated macro through VbaText.
        ''' </summary>
        Private _addressOutput As String
        Private _StyleTableExcel As DownloaderXLManager.IndexTableStil
        Private _typeViewOptions As DownloaderXLManager.TypeViewOptions
        Private _periodicity As String
        Private _startDate As Date
        Private _endDate As Date
        Private _dateRange As Boolean
        ''' <summary>
        ''' Free text placed in the macro's description string through VbaText, so quotes and line
        ''' breaks in it stay legal VBA.
        ''' </summary>
        Private _FieldsOutputToSheet As String
        Private _DirectionOfData As DownloaderXLManager.TypeDirectionOfData
        ' Start of every refresh macro's name; the "_A1" in it is what RerurnListMacrosNameOnBook looks for.
        Private Const MacrosModuleNameA1 As String = "Refresh_A1"

        Property WebRequest() As DownloaderXLManager.TypeWebRequest
            Get
                Return _WebRequest
            End Get
            Set(ByVal Value As DownloaderXLManager.TypeWebRequest)
                _WebRequest = Value
            End Set
        End Property
        Property addressOutput() As String
            Get
                Return _addressOutput
            End Get
            Set(ByVal Value As String)
                _addressOutput = Value
            End Set
        End Property
        Property StyleTableExcel() As DownloaderXLManager.IndexTableStil
            Get
                Return _StyleTableExcel
            End Get
            Set(ByVal Value As DownloaderXLManager.IndexTableStil)
                _StyleTableExcel = Value
            End Set
        End Property
        Property typeViewOptions() As DownloaderXLManager.TypeViewOptions
            Get
                Return _typeViewOptions
            End Get
            Set(ByVal Value As DownloaderXLManager.TypeViewOptions)
                _typeViewOptions = Value
            End Set
        End Property
        ''' <summary>
        ''' Looks up the source's display name in ArrayDataSource by the WebRequest value when that
        ''' value does not exceed the array's count; otherwise it gives Nothing, and the generated
        ''' description then has an empty source part.
        ''' </summary>
        ReadOnly Property NameDataCource() As String
            Get
                If WebRequest <= DownloaderXLManager.ArrayDataSource.Count Then
                    Return DownloaderXLManager.ArrayDataSource(WebRequest)
                Else
                    Return Nothing
                End If
            End Get
        End Property
        Property periodicity() As String
            Get
                Return _periodicity
            End Get
            Set(ByVal Value As String)
                _periodicity = Value
            End Set
        End Property
        Property startDate() As Date
            Get
                Return _startDate
            End Get
            Set(ByVal Value As Date)
                _startDate = Value
            End Set
        End Property
        Property endDate() As Date
            Get
                Return _endDate
            End Get
            Set(ByVal Value As Date)
                _endDate = Value
            End Set
        End Property
        Property DateRange() As Boolean
            Get
                Return _dateRange
            End Get
            Set(ByVal Value As Boolean)
                _dateRange = Value
            End Set
        End Property
        Property FieldsOutputToSheet() As String
            Get
                Return _FieldsOutputToSheet
            End Get
            Set(ByVal Value As String)
                _FieldsOutputToSheet = Value
            End Set
        End Property
        Property DirectionOfData() As DownloaderXLManager.TypeDirectionOfData
            Get
                Return _DirectionOfData
            End Get
            Set(ByVal Value As DownloaderXLManager.TypeDirectionOfData)
                _DirectionOfData = Value
            End Set
        End Property


        ''' <summary>
        ''' Any exception while building the text is swallowed, so a failure leaves the workbook
        ''' unchanged and the caller is not told; InsertMacroCode reports its own errors in a
        ''' message box.
        ''' </summary>
        Public Sub CreateMacrosDividendsToUserSheet(ByRef SheetName As String, ByRef TickerName As String)
            Dim macroName As String
            Try
                Dim macroCode As String
                macroCode = Nothing
                ' The sub name is the prefix, the ticker and the date as yyyyMMdd (ChangeCoding
                ' drops the space between them). Calling again on the same day with
                ' the same ticker gives the same name, and InsertMacroCode then replaces the
                ' earlier macro instead of adding a second one.
                macroName = Me.ChangeCoding(MacrosModuleNameA1 & " " & TickerName & "" & Format(Now(), "yyyyMMdd"))

                ' The generated sStr is a VBA expression of several quoted pieces joined by "&":
                ' ticker, load date and time, source name, start and end date, fields and
                ' direction. Date parts are not zero-padded, so month 3 and day 5 appear as
                ' "-3-5". DirectionOfData is concatenated as an enum, so its number appears in the
                ' text.
                macroCode = "Sub " & macroName & "()" & vbCrLf & _
                       "  Dim sStr as String" & vbCrLf & _
                       "  Dim sSheetName as String" & vbCrLf & _
                       "  Dim sMaURL, nTable, nTableParam, sUserSheet" & vbCrLf & _
                       "  Application.DisplayAlerts = False" & vbCrLf & _
                       " sStr = " & Chr(34) & "'" & VbaText(TickerName) & ";  Data loaded " & Now.Date & "  " & TimeOfDay() & ";  " & Chr(34) & _
                       " &" & Chr(34) & "  " & NameDataCource & ";  " & Chr(34) & _
                       " &" & Chr(34) & " Start Date: " & startDate.Year & "-" & startDate.Month & "-" & startDate.Day & " End Date: " & _
                       "" & endDate.Year & "-" & endDate.Month & "-" & endDate.Day & ";  " & Chr(34) & _
                       " & " & Chr(34) & VbaText(_FieldsOutputToSheet) & " ;" & Chr(34) & " & " & Chr(34) & "Direction of data: " & DirectionOfData & " of the class;   " & Chr(34) & vbCrLf

                'This Woorksheet
                macroCode &= "  sSheetName  =""" & VbaText(TickerName) & """" & vbCrLf & _
                "  sMaURL = """ & VbaText(_addressOutput) & """" & vbCrLf & _
                "  nTable = " & Me.WebRequest & vbCrLf & "  nTableParam = " & Me.StyleTableExcel & vbCrLf & _
                "  sUserSheet = """ & VbaText(SheetName) & """" & vbCrLf & _
                "  Call MyModule_URL(sStr ,sSheetName ,sMaURL, nTable, nTableParam)" & vbCrLf & _
                "End Sub" & vbCrLf

                ' The sheet tab name picks the worksheet whose code module receives the sub; if no
                ' worksheet has that name, nothing is written.
                InsertMacroCode(macroCode, SheetName, macroName)

            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Builds the same kind of sub for option data; the generated sub only fills its variables
        ''' and calls nothing.
        ''' </summary>
        Public Sub CreateMacrosOptionsToUserSheet(ByRef SheetName As String, ByRef TickerName As String)
            Dim macroName As String
            Try
                Dim macroCode As String
                macroCode = Nothing
                ' Uses the same name rule as the other two methods, so for one ticker on one day
                ' all three produce the same sub name. The last one called replaces the earlier
                ' sub in that sheet.
                macroName = Me.ChangeCoding(MacrosModuleNameA1 & " " & TickerName & "" & Format(Now(), "yyyyMMdd"))

                ' The description here holds only the ticker, the load time and the source name;
                ' dates, fields and direction are not written.
                macroCode = "Sub " & macroName & "()" & vbCrLf & _
                       "  Dim sStr as String" & vbCrLf & _
                       "  Dim sSheetName as String" & vbCrLf & _
                       "  Dim sMaURL, nTable, nTableParam, sUserSheet, nOption" & vbCrLf & _
                       "  Application.DisplayAlerts = False" & vbCrLf & _
                       "  sStr = " & Chr(34) & "'" & VbaText(TickerName) & ";  Data loaded " & Now().Date & "  " & TimeOfDay() & ";  " & Chr(34) & _
                       " &" & Chr(34) & "  " & NameDataCource & ";  " & Chr(34) & vbCrLf

                'This Woorksheet
                macroCode &= "  sSheetName  =""" & VbaText(TickerName) & """" & vbCrLf & _
                "  sMaURL = """ & CType(Me.WebRequest, Integer) & """" & vbCrLf & _
                "  nTable = ""'" & VbaText(_addressOutput) & """" & vbCrLf & "  nTableParam = " & CType(Me.StyleTableExcel, Integer) & vbCrLf & _
                "  sUserSheet = """ & VbaText(SheetName) & """" & vbCrLf & _
                "  nOption = " & CType(Me.typeViewOptions, Integer) & vbCrLf & _
                "End Sub" & vbCrLf

                ' Errors inside InsertMacroCode surface as a message box; errors before it are
                ' swallowed by the empty Catch below.
                InsertMacroCode(macroCode, SheetName, macroName)

            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Builds the general refresh sub, whose description adds periodicity and either an
        ''' explicit date range or a length in days, depending on DateRange.
        ''' </summary>
        Public Sub CreateMacrosToUserSheet(ByRef SheetName As String, ByRef TickerName As String)
            Dim macroName As String
            Dim parm1, parm2 As String
            Try
                Dim macroCode As String
                macroCode = Nothing
                macroName = Me.ChangeCoding(MacrosModuleNameA1 & " " & TickerName & "" & Format(Now(), "yyyyMMdd"))
                ' parm1 and parm2 always get a value from one of the two branches below before
                ' they are used.
                parm1 = Nothing
                parm2 = Nothing
                macroCode = "Sub " & macroName & "()" & vbCrLf & _
                       "  Dim sStr as String" & vbCrLf & _
                       "  Dim sSheetName, sMaURL, nTable, nTableParam, nOption" & vbCrLf & _
                       "  Application.DisplayAlerts = False" & vbCrLf & _
                       "   sStr = " & Chr(34) & "'" & VbaText(TickerName) & ";  Data loaded " & Now().Date & "  " & TimeOfDay() & ";  " & Chr(34) & _
                       " &" & Chr(34) & "  " & NameDataCource & ";  " & Chr(34) & _
                       " &" & Chr(34) & " Periodicity: " & VbaText(periodicity) & ";" & Chr(34)

                ' With DateRange set, parm1 adds "Start Date: ... End Date: ..." to sStr and
                ' nTable gets a text marker ending in "Yes". Otherwise parm1 gives only a
                ' whole-day count and the marker ends in "Not".
                If DateRange = True Then
                    parm1 = " &" & Chr(34) & "Start Date: " & startDate.Year & "-" & startDate.Month & "-" & startDate.Day & " End Date: " & _
                    "" & endDate.Year & "-" & endDate.Month & "-" & endDate.Day & ";" & Chr(34)
                    parm2 = "'Fxs Timerange Yes "

                Else
                    ' DateDiff counts whole days from startDate to endDate, so the 1st to the 31st
                    ' of one month gives "Range of data: 30 day"; an endDate before startDate
                    ' gives a negative count.
                    parm1 = " &" & Chr(34) & "Range of data: " & DateDiff(DateInterval.Day, startDate, endDate) & " day;" & Chr(34)
                    parm2 = "'Fxs Timerange Not"
                End If
                ' parm1 continues the same VBA statement as the sStr line above, so it starts with
                ' "&" and no line break comes between them.
                macroCode &= parm1
                'This Woorksheet
                macroCode &= vbCrLf & "  sStr =  sStr & " & Chr(34) & " " & VbaText(_FieldsOutputToSheet) & _
                "; Direction of data: " & DirectionOfData & " of the class;" & Chr(34) & vbCrLf & _
                "  sSheetName  =""" & VbaText(TickerName) & """" & vbCrLf & _
                "  sMaURL = """ & CType(Me.WebRequest, Integer) & """" & vbCrLf & _
                "  nTable = """ & parm2 & """" & vbCrLf & "  nTableParam = """ & VbaText(_addressOutput) & """" & vbCrLf & _
                "  nOption = """ & VbaText(SheetName) & """" & vbCrLf & _
                "End Sub" & vbCrLf

                ' The generated sub only fills sSheetName, sMaURL, nTable, nTableParam and nOption
                ' as strings; it calls nothing.
                InsertMacroCode(macroCode, SheetName, macroName)

            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Lists the macros of the active workbook whose name contains "_A1". Each entry is the sheet
        ''' tab name, ";" and the name Application.Run takes, 'Book'!CodeName.Macro. Any failure,
        ''' such as refused access to the VBA project, returns Nothing rather than a partial list.
        ''' </summary>
        Public Function RerurnListMacrosNameOnBook() As List(Of String)
            ' Any failure leaves the function result at its default of Nothing.
            Try
                Dim list As New List(Of String)()
                Dim text As String = Nothing
                Dim sModuleName As String = Nothing
                Dim lineCount As Integer
                Dim i As Integer = 1
                Dim i_pos0 As Integer = 0
                Dim i_pos1 As Integer = 0
                Dim sub_name As String = Nothing
                Dim markerPos As Integer = 0
                Dim sheetTabName As String = Nothing
                Dim separator As String = ";"

                list.Clear()

                ' Only the active workbook is read; the name is used in each entry in the form
                ' 'Book'!Module.Macro.
                Dim ActiveBook1 As Workbook = MyExcelProperties.MyExcel.ActiveWorkbook
                Dim ExcelName As String = ActiveBook1.Name.ToString
                Dim vbproj As VBProject = (ActiveBook1).VBProject


                ' Every component is scanned: sheet modules, the workbook module, standard modules
                ' and class modules.
                For Each vbcom As VBComponent In (vbproj).VBComponents
                    lineCount = vbcom.CodeModule.CountOfLines
                    ' Modules with zero or one line are skipped, so a module that holds only
                    ' "Option Explicit" is not read.
                    If (lineCount > 1) Then
                        sModuleName = vbcom.Name
                        text = vbcom.CodeModule.Lines(1, lineCount)
                        i = 1
                        Do
                            'Macro finden
                            i_pos0 = InStr(i, text, "Sub ", CompareMethod.Text)
                            If i_pos0 <= 0 Then Exit Do
                            ' The name ends at the first "()" after the match; a sub declared with
                            ' parameters is skipped, and its "Sub " is paired with the next "()"
                            ' further on.
                            i_pos1 = InStr(i_pos0, text, "()", CompareMethod.Text)
                            If i_pos1 <= 0 Then Exit Do

                            ' The taken text still begins with "Sub "; Mid from 5 keeps the name.
                            sub_name = Mid(text, i_pos0, i_pos1 - i_pos0)
                            ' Only names containing "_A1" in any letter case are listed, which
                            ' matches the Refresh_A1 prefix of the generated subs.
                            markerPos = InStr(1, sub_name, "_A1", CompareMethod.Text)
                            If markerPos > 0 Then
                                sub_name = "'" & ExcelName & "'!" & sModuleName & "." & Mid(sub_name, 5)
                                ' Maps the component's code name back to a sheet tab name. The
                                ' result is Nothing for components that are not worksheets, and
                                ' the entry then starts with ";".
                                sheetTabName = GetSheetTabName(sModuleName)
                                list.Add(sheetTabName & separator & sub_name)
                            End If
                            ' Restarting at the "()" position always moves past the last "Sub "
                            ' match, so the loop ends once no later "Sub " or "()" is found.
                            i = i_pos1
                        Loop
                    End If
                Next vbcom

                ' Dropping the COM references here releases them before the list is returned.
                vbproj = Nothing
                ActiveBook1 = Nothing

                RerurnListMacrosNameOnBook = list
            Catch ex As Exception

            End Try
        End Function

        ''' <summary>
        ''' Removes only "(", ")", ".", double quote, ":", apostrophe, space, CR and LF. All other
        ''' characters pass through, so "a(b).c d" becomes "abcd".
        ''' </summary>
        Private Function ChangeCoding(ByVal Addr As String) As String
            ' Each listed character is removed on its own, one Replace per character, left to
            ' right; the order does not change the result.
            Dim Str As String
            Dim il, i As Integer
            ChangeCoding = Addr
            Str = "()." & Chr(34) & ":' " & vbCr & vbLf
            il = Len(Str)
            For i = 1 To il
                ChangeCoding = Replace(ChangeCoding, Mid(Str, i, 1), "")
            Next
        End Function
        ''' <summary>
        ''' Prepares a value for use inside a double-quoted VBA literal. Quotes are doubled, so say
        ''' "hi" becomes say ""hi"". Each CR or LF closes the literal, joins vbCr or vbLf and
        ''' reopens it, so the generated statement stays on one line. Nothing comes back as Nothing,
        ''' which concatenates as an empty string.
        ''' </summary>
        Private Function VbaText(ByVal Value As String) As String
            If Value Is Nothing Then Return Nothing
            Value = Replace(Value, Chr(34), Chr(34) & Chr(34))
            Value = Replace(Value, vbCr, Chr(34) & " & vbCr & " & Chr(34))
            Value = Replace(Value, vbLf, Chr(34) & " & vbLf & " & Chr(34))
            Return Value
        End Function
        ''' <summary>
        ''' Writes vbModuleCode into the code module of the worksheet whose tab name is ModuleName.
        ''' It returns True only when the whole insertion succeeded.
        ''' </summary>
        Private Function InsertMacroCode(ByRef vbModuleCode As String, ByRef ModuleName As String, ByRef mySub As String) As Boolean
            Dim varVbCodeMod As CodeModule
            Dim lngCountOfLines As Integer, strModuleName As String
            Dim lngstartline, lngNumOfLines As Integer
            InsertMacroCode = False

            Try
                lngCountOfLines = 0
                ' The tab name is turned into the sheet's code name, because VBComponents are
                ' keyed by code name, not by tab name.
                strModuleName = GetSheetCodeName(ModuleName)
                If String.IsNullOrEmpty(strModuleName) Then Exit Function
                varVbCodeMod = MyExcelProperties.MyExcel.ActiveWorkbook.VBProject.VBComponents.Item(strModuleName).CodeModule
                lngCountOfLines = varVbCodeMod.CountOfLines
                ' An empty module first gets "Option Explicit" so the new sub follows the module's
                ' declarations.
                If lngCountOfLines = 0 Then
                    varVbCodeMod.InsertLines(1, "Option Explicit")
                    lngCountOfLines = 2
                End If
                ' A zero start line means no sub of that name exists yet; any other value causes
                ' the old sub to be deleted first, so rerunning a Create method replaces the macro
                ' instead of duplicating it.
                lngstartline = GetProcStartLine(strModuleName, mySub)
                If lngstartline <> 0 Then
                    lngNumOfLines = GetProcCountLines(strModuleName, mySub)
                    MyExcelProperties.MyExcel.ActiveWorkbook.VBProject.VBComponents.Item(strModuleName).CodeModule.DeleteLines(lngstartline, lngNumOfLines)
                    ' The line count is read again after the deletion, so the new code is appended
                    ' right after the module's last remaining line.
                    lngCountOfLines = varVbCodeMod.CountOfLines
                End If
                ''Lines einfügen.
                varVbCodeMod.InsertLines(1 + lngCountOfLines, vbModuleCode)
                varVbCodeMod = Nothing
                InsertMacroCode = True
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Error")
            End Try

        End Function
        ''' <summary>
        ''' Finds the worksheet whose tab name equals ModuleName, ignoring letter case, and returns
        ''' its code name. It returns Nothing when no worksheet matches. On Error Resume Next means
        ''' a failing step is skipped rather than raised.
        ''' </summary>
        Private Function GetSheetCodeName(ByRef ModuleName As String) As String
            GetSheetCodeName = Nothing
            On Error Resume Next
            Dim sheetIndex As Integer
            Dim CurSheetName, strSheetName As String
            CurSheetName = Nothing
            strSheetName = Nothing

            ' Only worksheets are searched; chart sheets never match.
            Dim workbookSheets As Sheets = MyExcelProperties.MyExcel.ActiveWorkbook.Worksheets
            For sheetIndex = 1 To workbookSheets.Count
                CurSheetName = workbookSheets(sheetIndex).Name
                If StrComp(ModuleName, CurSheetName, CompareMethod.Text) = 0 Then
                    strSheetName = workbookSheets.Item(sheetIndex).CodeName.ToString
                    ' An empty CodeName is refreshed by inserting and then deleting one line in
                    ' the workbook's own module, which leaves its text unchanged, and is then read
                    ' again.
                    If String.IsNullOrEmpty(strSheetName) Then
                        With MyExcelProperties.MyExcel.ActiveWorkbook.VBProject.VBComponents.Item(MyExcelProperties.MyExcel.ActiveWorkbook.CodeName).CodeModule
                            .InsertLines(1, MacrosModuleNameA1)
                            .DeleteLines(1, 1)
                        End With
                        strSheetName = workbookSheets.Item(sheetIndex).CodeName.ToString
                    End If
                    GetSheetCodeName = strSheetName
                    Exit For
                End If
            Next

            workbookSheets = Nothing
        End Function
        ''' <summary>
        ''' ProcStartLine raises an error when the sub does not exist; On Error Resume Next then
        ''' leaves the result at 0, which InsertMacroCode reads as "no existing macro".
        ''' </summary>
        Private Function GetProcStartLine(ByRef ModuleName As String, ByRef mySub As String) As Integer
            GetProcStartLine = 0
            On Error Resume Next
            GetProcStartLine = MyExcelProperties.MyExcel.ActiveWorkbook.VBProject.VBComponents.Item(ModuleName).CodeModule.ProcStartLine(mySub, vbext_ProcKind.vbext_pk_Proc)
            Return GetProcStartLine
        End Function
        ''' <summary>
        ''' Gives the number of lines InsertMacroCode deletes for the old sub. A failed lookup
        ''' leaves 0.
        ''' </summary>
        Private Function GetProcCountLines(ByRef ModuleName As String, ByRef mySub As String) As Integer
            GetProcCountLines = 0
            On Error Resume Next
            GetProcCountLines = MyExcelProperties.MyExcel.ActiveWorkbook.VBProject.VBComponents.Item(ModuleName).CodeModule.ProcCountLines(mySub, vbext_ProcKind.vbext_pk_Proc)
            Return GetProcCountLines
        End Function
        ''' <summary>
        ''' Inverse of GetSheetCodeName: it maps a component code name to its worksheet tab name,
        ''' comparing without regard to letter case. It returns Nothing when no worksheet matches.
        ''' </summary>
        Private Function GetSheetTabName(ByRef codeName As String) As String


            GetSheetTabName = Nothing
            On Error Resume Next
            Dim sheetIndex As Integer
            Dim CurSheetName, strSheetName As String
            CurSheetName = Nothing
            strSheetName = Nothing

            Dim workbookSheets As Sheets = MyExcelProperties.MyExcel.ActiveWorkbook.Worksheets
            For sheetIndex = 1 To workbookSheets.Count
                CurSheetName = workbookSheets(sheetIndex).Name
                strSheetName = workbookSheets.Item(sheetIndex).CodeName.ToString
                ' Each sheet's empty code name is refreshed in the same way as in GetSheetCodeName
                ' before it is compared.
                If String.IsNullOrEmpty(strSheetName) Then
                    With MyExcelProperties.MyExcel.ActiveWorkbook.VBProject.VBComponents.Item(MyExcelProperties.MyExcel.ActiveWorkbook.CodeName).CodeModule
                        .InsertLines(1, MacrosModuleNameA1)
                        .DeleteLines(1, 1)
                    End With
                    strSheetName = workbookSheets.Item(sheetIndex).CodeName.ToString
                End If
                ' If a sheet's code name is still empty after the refresh, the search stops there
                ' and returns Nothing, even if a later sheet would have matched.
                If (String.IsNullOrEmpty(strSheetName)) Then Return GetSheetTabName
                If StrComp(codeName, strSheetName, CompareMethod.Text) = 0 Then
                    GetSheetTabName = CurSheetName
                    Exit For
                End If

            Next

            ' The COM reference is released before returning; the result stays Nothing unless a
            ' match was found above.
            workbookSheets = Nothing
        End Function


    End Class
End Namespace
