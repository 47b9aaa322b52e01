' Shows the workbook's macros in a three-column grid: a tick box, the first part of each entry,
' and the second part, which is the name passed to Excel. The user ticks rows and runs the ticked
' macros in grid order. Load fills the grid, restores column widths, size and position from
' application settings, then refreshes the Run button and the count label. Closing writes those
' settings back and saves them. Every tick is committed at once, so CellValueChanged recounts the
' ticks. Captions come from TextBuilder and are reapplied whenever the runtime language changes.
Imports DownloaderXLLibrary.DownloaderXLManager

Namespace DownloaderXLLibrary
Public Class CustomUpdateForm
    ''' <summary>
    ''' Title used for both the completion message box and the error message box in ButtonRun_Click.
    ''' </summary>
    Private Const CaptionError As String = TitleProject

    ''' <summary>
    ''' ButtonCheckUncheck_Click compares the button caption with this text to choose the toggle
    ''' direction, so the two captions must differ.
    ''' </summary>
    Private ReadOnly Property ButtonCheckUncheckCheck As String
        Get
            Return TextBuilder.GetText(94, "Check All")
        End Get
    End Property

    Private ReadOnly Property ButtonCheckUncheckUnCheck As String
        Get
            Return TextBuilder.GetText(159, "Uncheck All")
        End Get
    End Property

    Private ReadOnly Property LabelCountOfText As String
        Get
            Return TextBuilder.GetText(160, "Quantity: ")
        End Get
    End Property

    Private ReadOnly Property LabelCountOfText2 As String
        Get
            Return TextBuilder.GetText(152, " of ")
        End Get
    End Property

    Private ReadOnly Property textUserDefinedUpdateMainForm As String
        Get
            Return TextBuilder.GetText(92, "Custom Update")
        End Get
    End Property

    Private ReadOnly Property textRunSelectedMacros As String
        Get
            Return TextBuilder.GetText(93, "Run")
        End Get
    End Property

    Private Function GetSettings() As My.MySettings
        Return My.MySettings.Default
    End Function

    Public Sub New()
        ' Этот вызов является обязательным для конструктора форм Windows Form.
        InitializeComponent()
        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        ml_UpdateControls()
        ' The static event keeps a reference to this form, so the Disposed handler removes the
        ' subscription to stop a closed form from being kept alive and updated.
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    Private Sub CustomUpdateForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    Private Sub CustomUpdateForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Runs while the grid still exists, so the current column widths can be read before they
        ' are saved.
        SaveSettings()
    End Sub

    Private Sub CustomUpdateForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        FillGrid()
    End Sub

    Private Sub FillGrid()
        Dim myVBAMacrosSheet As New VBAMacrosSheet
        ' Each entry is expected to hold two parts separated by a semicolon; for example "A;B"
        ' puts A in Column2 and B in Column3. Entries with any other number of parts are skipped
        ' at the length check.
        Dim myMacrosListForWB As List(Of String) = myVBAMacrosSheet.RerurnListMacrosNameOnBook
        myVBAMacrosSheet = Nothing

        Dim myGrid As DataGridView
        myGrid = Me.DataGridViewMacros
        ' Clearing first means a second call does not duplicate rows.
        myGrid.Rows.Clear()
        Dim IndexRow As Integer
        Dim parts() As String
        Dim partIndex As Integer
        If Not (myMacrosListForWB Is Nothing) Then
            For Each item As String In myMacrosListForWB
                parts = item.Split(CChar(";"))
                partIndex = 0
                If parts.Length = 2 Then
                    myGrid.Rows.Add()
                    IndexRow = myGrid.Rows.Count - 1
                    ' New rows start unticked, so Run stays disabled until the user ticks
                    ' something.
                    myGrid.Item(Column1.Name, IndexRow).Value = False

                    For Each part As String In parts
                        If partIndex = 0 Then
                            myGrid.Item(Column2.Name, IndexRow).Value = part
                        Else
                            myGrid.Item(Column3.Name, IndexRow).Value = part
                        End If
                        partIndex = partIndex + 1
                    Next
                End If
            Next
        End If
        myGrid = Nothing

        LoadGridWidthSettings()
        Dim mySettings As My.MySettings = GetSettings()
        Me.Size = mySettings.CustomUpdateFormSize
        Me.Location = mySettings.CustomUpdateFormPostion
        mySettings = Nothing

        ' Both buttons depend on the rows just added; with an empty list, Run and the toggle are
        ' disabled and the label reads "Quantity: 0 of 0".
        SetControlEnableRun()
        SetControlEnableCheckUncheck()
    End Sub

    Private Sub LoadGridWidthSettings()
        Dim mySettings As My.MySettings = GetSettings()
        DataGridViewMacros.Columns(Column1.Name).Width = mySettings.Column1Width
        DataGridViewMacros.Columns(Column2.Name).Width = mySettings.Column2Width
        DataGridViewMacros.Columns(Column3.Name).Width = mySettings.Column3Width
        mySettings = Nothing
    End Sub

    Private Sub SaveGridWidthSettings()
        ' Skips the copy when the grid has no columns, so the named column lookups are never
        ' attempted on an empty collection.
        If (DataGridViewMacros.Columns.Count > 0) Then
            Dim mySettings As My.MySettings = GetSettings()
            mySettings.Column1Width = DataGridViewMacros.Columns(Column1.Name).Width
            mySettings.Column2Width = DataGridViewMacros.Columns(Column2.Name).Width
            mySettings.Column3Width = DataGridViewMacros.Columns(Column3.Name).Width
            mySettings = Nothing
        End If
    End Sub

    Private Sub SaveSettings()
        SaveGridWidthSettings()
        Dim mySettings As My.MySettings = GetSettings()
        mySettings.CustomUpdateFormSize = Me.Size
        mySettings.CustomUpdateFormPostion = Me.Location
        ' Only this call persists the values; SaveGridWidthSettings just sets them on the shared
        ' settings object.
        mySettings.Save()
        mySettings = Nothing
    End Sub

    Private Sub ButtonCheckUncheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCheckUncheck.Click
        ' The button caption doubles as the toggle state. ml_UpdateControls sets it to the check
        ' caption at construction and on a language change, so the next click ticks every row.
        If (ButtonCheckUncheck.Text = ButtonCheckUncheckCheck) Then
            SetMacrosChecked(True)
            ButtonCheckUncheck.Text = ButtonCheckUncheckUnCheck
        Else
            SetMacrosChecked(False)
            ButtonCheckUncheck.Text = ButtonCheckUncheckCheck
        End If
    End Sub

    ''' <summary>
    ''' Sets every tick cell to the same state, then recounts so the label and the Run button match.
    ''' </summary>
    Private Sub SetMacrosChecked(ByRef NewState As Boolean)
        Dim myGrid As DataGridView = DataGridViewMacros
        For IndexRow As Integer = 0 To myGrid.Rows.Count - 1
            myGrid.Item(Column1.Name, IndexRow).Value = NewState
        Next
        myGrid = Nothing
        SetControlEnableRun()
    End Sub

    Private Sub SetControlEnableRun()
        Dim newState As Boolean
        newState = False
        Dim CountItems As Integer
        CountItems = 0
        Dim myGrid As DataGridView = DataGridViewMacros
        For IndexRow As Integer = 0 To myGrid.Rows.Count - 1
            ' Compares the cell's object value with True under late binding; ticked cells count
            ' toward the label. For example, 2 ticked of 5 rows gives "Quantity: 2 of 5" and
            ' enables Run.
            If (myGrid.Item(Column1.Name, IndexRow).Value = True) Then
                newState = True
                CountItems = CountItems + 1
            End If
        Next
        LabelCountOf.Text = LabelCountOfText & CountItems & LabelCountOfText2 & myGrid.Rows.Count
        myGrid = Nothing


        ButtonRun.Enabled = newState
    End Sub

    Private Sub SetControlEnableCheckUncheck()
        Dim newState As Boolean
        newState = False
        Dim myGrid As DataGridView = DataGridViewMacros
        ' The toggle only makes sense when there is at least one row to tick.
        If (myGrid.Rows.Count > 0) Then
            newState = True
        End If
        myGrid = Nothing

        ButtonCheckUncheck.Enabled = newState
    End Sub

    Private Sub ButtonRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRun.Click
        Try
            Dim countOfCkecked As Integer = 0
            With DataGridViewMacros
                For scorer As Integer = 0 To .Rows.Count - 1
                    If (.Item(Column1.Name, scorer).Value = True) Then
                        countOfCkecked = countOfCkecked + 1
                    End If
                Next
            End With

            ' In the free mode, ticking more than three macros (say four) shows the limit message
            ' and runs nothing.
            If ((countOfCkecked > 3) AndAlso (FreeProgram)) Then
                ViewFreeForm(textMaxTickerCountFreeMessage)
                Exit Sub
            End If
            ' Stores a point 150 pixels below this form's top-left corner in the shared
            ' LocationDownloaderForm.
            LocationDownloaderForm = New Point(Me.Location.X, Me.Location.Y + 150)

            Dim progressMaximum As Integer = 0
            Dim progressStep As Integer = 0 ' итерации до maximum
            Dim macroCount As Integer = 0
            With DataGridViewMacros
                For rowIndex As Integer = 0 To .Rows.Count - 1
                    If (.Item(Column1.Name, rowIndex).Value = True) Then
                        macroCount = macroCount + 1
                    End If
                Next
            End With
            ' Each macro takes two progress steps, one before its run and one after. With 3 ticked
            ' macros the maximum is 6, and the last step lands exactly on it.
            progressMaximum = 2 * macroCount

            With ProgressBarProcess
                .Minimum = 0
                .Maximum = progressMaximum
            End With
            Dim macroNameForWork As String = Nothing
            With DataGridViewMacros
                For rowIndex As Integer = 0 To .Rows.Count - 1
                    ' The shared counter is reset both before and after each row, so every macro
                    ' starts from zero.
                    scorerRunMacros = 0
                    If (.Item(Column1.Name, rowIndex).Value = True) Then
                        macroNameForWork = CStr(.Item(Column3.Name, rowIndex).Value)
                        progressStep = progressStep + 1
                        ProgressBarProcess.Value = progressStep

                        ' Runs synchronously in Excel. An exception here skips the remaining
                        ' macros, and control jumps to the Catch block with the bar left part-way;
                        ' macros that already ran are not undone.
                        MyExcelProperties.MyExcel.Application.Run(macroNameForWork)

                        progressStep = progressStep + 1
                        ProgressBarProcess.Value = progressStep
                    End If
                    scorerRunMacros = 0
                Next
            End With
            ' Reached only when every ticked macro ran without throwing.
            MsgBox(textEndProcess, MsgBoxStyle.Information, CaptionError)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, CaptionError)
        End Try
    End Sub

    ''' <summary>
    ''' Also resets the toggle to the check caption and sets the label to the bare prefix without
    ''' counts, until SetControlEnableRun writes the counts again.
    ''' </summary>
    Protected Overridable Sub ml_UpdateControls()
        Me.Text = textUserDefinedUpdateMainForm
        ButtonCheckUncheck.Text = ButtonCheckUncheckCheck
        ButtonRun.Text = textRunSelectedMacros
        LabelCountOf.Text = LabelCountOfText
    End Sub

    Private Sub DataGridViewMacros_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridViewMacros.CellValueChanged
        Dim grid As DataGridView
        grid = CType(sender, DataGridView)
        ' Forces a repaint so the committed tick shows at once.
        grid.Invalidate()
        SetControlEnableRun()
        grid = Nothing
    End Sub

    Private Sub DataGridViewMacros_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridViewMacros.CurrentCellDirtyStateChanged
        With DataGridViewMacros
            ' Commits a tick-box edit as soon as it becomes dirty, so CellValueChanged fires on
            ' the click rather than when the cell loses focus, and the count and Run button update
            ' immediately.
            If .IsCurrentCellDirty Then .CommitEdit(DataGridViewDataErrorContexts.Commit)
        End With
    End Sub

    ''' <summary>
    ''' Mono raises no CurrentCellDirtyStateChanged for a check box click and keeps
    ''' IsCurrentCellDirty False, so the click itself commits too.
    ''' </summary>
    Private Sub DataGridViewMacros_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridViewMacros.CellContentClick
        DataGridViewMacros.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

End Class
End Namespace
