' Holds the controls, Excel reference and setup of a Windows Forms dialog that works against Excel
' through Office interop. The constructor builds the controls with InitializeComponent, then calls
' ConnectExcel and HookRefEditEvents, and finally subscribes ml_UpdateControls to the shared
' MlRuntime.LanguageChanged event. Control fields are declared WithEvents, so handlers written
' with Handles clauses attach to them when the fields are assigned. Dispose releases the component
' container and then always hands over to the base form.
Imports Microsoft.Office.Interop

Namespace DownloaderXLLibrary

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class DownloaderXLForm
    Inherits System.Windows.Forms.Form

    'Windows Form Designer uchun talab qilinadi
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each control field is Friend, so other code in the same assembly can reach it, and it is
    ''' assigned when InitializeComponent runs.
    ''' </summary>
    Friend WithEvents GroupBoxRangeOfDatas As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonFromButtomToTop As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonFromTopToButtom As System.Windows.Forms.RadioButton
    Friend WithEvents chboxSaveSettings As System.Windows.Forms.CheckBox
    Friend WithEvents lblLanguage As System.Windows.Forms.Label
    Friend WithEvents cbLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents lblDecimalPlaces As System.Windows.Forms.Label
    Friend WithEvents btnRestoreDefaultSettings As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents GroupBoxGorizontal As System.Windows.Forms.GroupBox
    Friend WithEvents lblCount As System.Windows.Forms.Label
    Friend WithEvents RadioButtonLogarithmic As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonLinear As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonExponential As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBoxAddTrendline As System.Windows.Forms.CheckBox
    Friend WithEvents NumericUpDownPeriod As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericUpDownOrder As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelPeriod As System.Windows.Forms.Label
    Friend WithEvents LabelOrder As System.Windows.Forms.Label
    Friend WithEvents LabelChartStyle As System.Windows.Forms.Label
    Friend WithEvents ComboBoxChartStyle As System.Windows.Forms.ComboBox
    Friend WithEvents RadioButtonTickersSheet As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonActiveSheet As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonNewSheet As System.Windows.Forms.RadioButton
    Friend WithEvents LabelPeriods As System.Windows.Forms.Label
    Friend WithEvents LabelForward As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownForward As System.Windows.Forms.NumericUpDown
    Friend WithEvents GroupBoxForecast As System.Windows.Forms.Panel
    Friend WithEvents CheckBoxDrawChart As System.Windows.Forms.CheckBox
    Friend WithEvents btnSymbolLookup As System.Windows.Forms.LinkLabel
    Friend WithEvents RefEditBeOD As RefEditControl.Excel2010RefEdit
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents LabelCommentDataSource As System.Windows.Forms.Label
    Friend WithEvents LinkLabelBacktestingXLPro As System.Windows.Forms.LinkLabel
    Friend WithEvents LabelBacktestingXLPro As System.Windows.Forms.Label
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents LinkLabelBulkQuotesXL As System.Windows.Forms.LinkLabel
    Friend WithEvents LabelBulkQuotesXLPro As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents LinkLabelLearnMoreAnalyzerXL As System.Windows.Forms.LinkLabel
    Friend WithEvents LabelCommentAnalyzerXLPro As System.Windows.Forms.Label
    Friend WithEvents TextBoxSeparatorForOption As System.Windows.Forms.TextBox
    Friend WithEvents LabelSeparatorForOption As System.Windows.Forms.Label

#Region "Private vars"


    ''' <summary>
    ''' A class-level Dim is private to the form.
    ''' </summary>
    Dim _excelApplication As Excel.Application

    Dim _bestCultureIndex As Integer

#End Region

#Region "Ctor's and Init's"

    ''' <summary>
    ''' InitializeComponent has to come first, because the calls after it run against a form whose
    ''' controls already exist.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ConnectExcel()

        HookRefEditEvents()

        ' Because LanguageChanged is Shared, one subscription lets every language change raised
        ' through MlRuntime reach this form instance.
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls

    End Sub

    ''' <summary>
    ''' The debugger steps over this method rather than stopping in it.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are disposed only when disposing is True, meaning an explicit Dispose
            ' call; _components is Nothing when no container was created.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' Sitting in Finally, the base disposal still runs even if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

#End Region

End Class

End Namespace
