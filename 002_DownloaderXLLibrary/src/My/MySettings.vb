Namespace DownloaderXLLibrary.My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Public NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' One shared instance, made when the class is first used and wrapped by Synchronized so
        ''' reads and writes through its indexer are locked and may come from more than one thread;
        ''' the wrapper comes back typed as the base class, hence the CType.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        ''' <summary>
        ''' Every call returns that same instance, so all readers share one set of values, and a
        ''' change made through it stays in memory until Save runs.
        ''' </summary>
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' Mono's settings provider writes a setting still at its default as an empty value, so
        ''' every setting is set to its own value before the values are saved.
        ''' </summary>
        Public Overrides Sub Save()
            ' Properties holds each setting declared below, so this pass touches all of them,
            ' including ones the program never changed.
            For Each setting As Global.System.Configuration.SettingsProperty In Properties
                ' Reading through the indexer loads the stored or default value, and writing it
                ' back marks the setting as changed, so the provider is handed an explicit value
                ' for it rather than treating it as untouched.
                Me(setting.Name) = Me(setting.Name)
            Next
            ' Runs after the pass above, so the provider receives every setting already marked as
            ' changed.
            MyBase.Save()
        End Sub

        ''' <summary>
        ''' Mono's Reset saves the values in memory again, so each setting is set back to its
        ''' default here and then saved.
        ''' </summary>
        Public Shadows Sub Reset()
            ' Shadows, not Overrides: only calls made through a MySettings reference reach this
            ' method, while a call through a base-class reference runs the base Reset instead.
            For Each setting As Global.System.Configuration.SettingsProperty In Properties
                ' A freshly made SettingsPropertyValue has no stored value, so reading
                ' PropertyValue converts the property's default text; for example MainFormSize
                ' goes back to width 400 and height 560.
                Me(setting.Name) = New Global.System.Configuration.SettingsPropertyValue(setting).PropertyValue
            Next
            ' This is the overriding Save above, so the reset values also pass through the
            ' self-assignment before they are written.
            Save()
        End Sub

        ''' <summary>
        ''' Each property below reads and writes by a string key through the indexer; the key must
        ''' match a declared setting name exactly, spelling included, or the lookup fails at run
        ''' time.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property SaveSettings() As Boolean
            Get
                ' CType unboxes the stored Object; when nothing is stored yet, the value is the
                ' attribute text False converted to a Boolean.
                Return CType(Me("SaveSettings"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("SaveSettings") = value
            End Set
        End Property

        ''' <summary>
        ''' User-scoped, so each user keeps an own value, the setter can change it at run time, and
        ''' Save writes it back.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("3")> _
        Public Property DownloadDecimalPlaces() As Integer
            Get
                ' Defaults to 3; nothing here limits the range, so any Integer that was stored
                ' comes back unchanged.
                Return CType(Me("DownloadDecimalPlaces"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("DownloadDecimalPlaces") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property DrawChart() As Boolean
            Get
                Return CType(Me("DrawChart"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("DrawChart") = value
            End Set
        End Property

        ''' <summary>
        ''' The text 100, 100 is turned into a Point with X and Y both 100 by the Point type's
        ''' converter.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("100, 100")> _
        Public Property MainFormPostion() As Global.System.Drawing.Point
            Get
                ' The key keeps the spelling Postion; renaming it would stop values stored earlier
                ' from being found under the new name.
                Return CType(Me("MainFormPostion"), Global.System.Drawing.Point)
            End Get
            Set(ByVal value As Global.System.Drawing.Point)
                Me("MainFormPostion") = value
            End Set
        End Property

        ''' <summary>
        ''' Converted the same way into a Size of width 400 and height 560.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("400, 560")> _
        Public Property MainFormSize() As Global.System.Drawing.Size
            Get
                ' Once a user value is stored it is returned instead of the default; in this class
                ' only Reset writes the default back.
                Return CType(Me("MainFormSize"), Global.System.Drawing.Size)
            End Get
            Set(ByVal value As Global.System.Drawing.Size)
                Me("MainFormSize") = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to 365; as with the other Integer settings here, no bounds are checked when it
        ''' is set.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("365")> _
        Public Property DayEndStartDate() As Integer
            Get
                Return CType(Me("DayEndStartDate"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("DayEndStartDate") = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the attribute text parsed into a Date, used only while no user value has been
        ''' stored.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("01/01/2010 00:00:00")> _
        Public Property StartDate() As Date
            Get
                Return CType(Me("StartDate"), Date)
            End Get
            Set(ByVal value As Date)
                Me("StartDate") = value
            End Set
        End Property

        ''' <summary>
        ''' Like StartDate, converted from its attribute text only when no user value exists.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("01/01/2011 00:00:00")> _
        Public Property EndDate() As Date
            Get
                Return CType(Me("EndDate"), Date)
            End Get
            Set(ByVal value As Date)
                Me("EndDate") = value
            End Set
        End Property

        ''' <summary>
        ''' Periodicity, DataDirection and RangeView each default to 0 and are plain Integers, so a
        ''' stored value outside what a caller expects is returned as it is.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property Periodicity() As Integer
            Get
                Return CType(Me("Periodicity"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("Periodicity") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property DataDirection() As Integer
            Get
                Return CType(Me("DataDirection"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("DataDirection") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property RangeView() As Integer
            Get
                Return CType(Me("RangeView"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("RangeView") = value
            End Set
        End Property

        ''' <summary>
        ''' The seven CheckBox settings from here to CheckBoxAdjClose all default to True, so a
        ''' fresh user starts with every one of them on.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property CheckBoxDate() As Boolean
            Get
                Return CType(Me("CheckBoxDate"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("CheckBoxDate") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property CheckBoxOpen() As Boolean
            Get
                Return CType(Me("CheckBoxOpen"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("CheckBoxOpen") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property CheckBoxHigh() As Boolean
            Get
                Return CType(Me("CheckBoxHigh"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("CheckBoxHigh") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property CheckBoxLow() As Boolean
            Get
                Return CType(Me("CheckBoxLow"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("CheckBoxLow") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property CheckBoxClose() As Boolean
            Get
                Return CType(Me("CheckBoxClose"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("CheckBoxClose") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property CheckBoxVolume() As Boolean
            Get
                Return CType(Me("CheckBoxVolume"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("CheckBoxVolume") = value
            End Set
        End Property

        ''' <summary>
        ''' Last of the CheckBox group; Reset returns it to True along with the other six.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property CheckBoxAdjClose() As Boolean
            Get
                Return CType(Me("CheckBoxAdjClose"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("CheckBoxAdjClose") = value
            End Set
        End Property

        ''' <summary>
        ''' TableStyleIndex, ChartSize and ArrayChartStyle default to 0; each is an Integer with no
        ''' check that it lies within any list.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property TableStyleIndex() As Integer
            Get
                Return CType(Me("TableStyleIndex"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("TableStyleIndex") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property ChartSize() As Integer
            Get
                Return CType(Me("ChartSize"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("ChartSize") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property ArrayChartStyle() As Integer
            Get
                Return CType(Me("ArrayChartStyle"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("ArrayChartStyle") = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to True, unlike most of the radio-button settings that follow.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property ShowVolume() As Boolean
            Get
                Return CType(Me("ShowVolume"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ShowVolume") = value
            End Set
        End Property

        ''' <summary>
        ''' Of the six RadioButton settings from here to RadioButtonMovingAverage, only this one
        ''' defaults to True; nothing in this class stops more than one from being stored as True.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property RadioButtonExponential() As Boolean
            Get
                Return CType(Me("RadioButtonExponential"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("RadioButtonExponential") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property RadioButtonLinear() As Boolean
            Get
                Return CType(Me("RadioButtonLinear"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("RadioButtonLinear") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property RadioButtonLogarithmic() As Boolean
            Get
                Return CType(Me("RadioButtonLogarithmic"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("RadioButtonLogarithmic") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property RadioButtonPolynomial() As Boolean
            Get
                Return CType(Me("RadioButtonPolynomial"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("RadioButtonPolynomial") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property RadioButtonPower() As Boolean
            Get
                Return CType(Me("RadioButtonPower"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("RadioButtonPower") = value
            End Set
        End Property

        ''' <summary>
        ''' False by default like the four before it, so after Reset RadioButtonExponential is the
        ''' only True one in the group.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property RadioButtonMovingAverage() As Boolean
            Get
                Return CType(Me("RadioButtonMovingAverage"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("RadioButtonMovingAverage") = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to 2; NumericUpDownPeriod and NumericUpDownForward follow with 14 and 0.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("2")> _
        Public Property NumericUpDownOrder() As Integer
            Get
                Return CType(Me("NumericUpDownOrder"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("NumericUpDownOrder") = value
            End Set
        End Property

        ''' <summary>
        ''' A plain Integer like the order and forward values, with no range applied here.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("14")> _
        Public Property NumericUpDownPeriod() As Integer
            Get
                Return CType(Me("NumericUpDownPeriod"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("NumericUpDownPeriod") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property NumericUpDownForward() As Integer
            Get
                Return CType(Me("NumericUpDownForward"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("NumericUpDownForward") = value
            End Set
        End Property

        ''' <summary>
        ''' RadioButtonNewSheet, RadioButtonActiveSheet and RadioButtonTickersSheet start with only
        ''' the first True; they are separate Booleans, so they are not kept exclusive here.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property RadioButtonNewSheet() As Boolean
            Get
                Return CType(Me("RadioButtonNewSheet"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("RadioButtonNewSheet") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property RadioButtonActiveSheet() As Boolean
            Get
                Return CType(Me("RadioButtonActiveSheet"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("RadioButtonActiveSheet") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property RadioButtonTickersSheet() As Boolean
            Get
                Return CType(Me("RadioButtonTickersSheet"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("RadioButtonTickersSheet") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property OutputRange() As String
            Get
                Return CType(Me("OutputRange"), String)
            End Get
            Set(ByVal value As String)
                Me("OutputRange") = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as text with no check on its characters, so any string that is set is saved as
        ''' given.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property PrefixSheetName() As String
            Get
                Return CType(Me("PrefixSheetName"), String)
            End Get
            Set(ByVal value As String)
                Me("PrefixSheetName") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property ComboBoxViewOptions() As Integer
            Get
                Return CType(Me("ComboBoxViewOptions"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("ComboBoxViewOptions") = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to a single | character; like the other string settings it keeps whatever text
        ''' was set.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("|")> _
        Public Property SeparatorForOption() As String
            Get
                Return CType(Me("SeparatorForOption"), String)
            End Get
            Set(ByVal value As String)
                Me("SeparatorForOption") = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to 0; an Integer index with no range check here.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property SourceOfData() As Integer
            Get
                Return CType(Me("SourceOfData"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("SourceOfData") = value
            End Set
        End Property

        ''' <summary>
        ''' The only setting here with no DefaultSettingValueAttribute, so Reset and first use have
        ''' no default text to convert; callers should not assume a list is present.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute()> _
        Public Property ArrayDataGridView() As Global.System.Collections.ArrayList
            Get
                Return CType(Me("ArrayDataGridView"), Global.System.Collections.ArrayList)
            End Get
            Set(ByVal value As Global.System.Collections.ArrayList)
                Me("ArrayDataGridView") = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to 0; a plain Integer with no range check here.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property TypeChart() As Integer
            Get
                Return CType(Me("TypeChart"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("TypeChart") = value
            End Set
        End Property

        ''' <summary>
        ''' The text en-US is converted into a CultureInfo; LanguageManager.ChangeInterfaceLangugae
        ''' ignores Nothing, so a missing value there leaves the language unchanged.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("en-US")> _
        Public Property Language() As Global.System.Globalization.CultureInfo
            Get
                Return CType(Me("Language"), Global.System.Globalization.CultureInfo)
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                Me("Language") = value
            End Set
        End Property

        ''' <summary>
        ''' OneStartSearchXL and CheckBoxAutomatically both default to True.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property OneStartSearchXL() As Boolean
            Get
                Return CType(Me("OneStartSearchXL"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("OneStartSearchXL") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property CheckBoxAutomatically() As Boolean
            Get
                Return CType(Me("CheckBoxAutomatically"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("CheckBoxAutomatically") = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to width 520 and height 400, converted like MainFormSize.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("520, 400")> _
        Public Property CustomUpdateFormSize() As Global.System.Drawing.Size
            Get
                Return CType(Me("CustomUpdateFormSize"), Global.System.Drawing.Size)
            End Get
            Set(ByVal value As Global.System.Drawing.Size)
                Me("CustomUpdateFormSize") = value
            End Set
        End Property

        ''' <summary>
        ''' Converted like MainFormPostion, and its key keeps the same Postion spelling, so the name
        ''' must not be corrected without losing stored values.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("100, 100")> _
        Public Property CustomUpdateFormPostion() As Global.System.Drawing.Point
            Get
                Return CType(Me("CustomUpdateFormPostion"), Global.System.Drawing.Point)
            End Get
            Set(ByVal value As Global.System.Drawing.Point)
                Me("CustomUpdateFormPostion") = value
            End Set
        End Property

        ''' <summary>
        ''' The three column widths default to 50, 150 and 290, 490 in all; they are plain Integers
        ''' with no minimum set here.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("50")> _
        Public Property Column1Width() As Integer
            Get
                Return CType(Me("Column1Width"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("Column1Width") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("150")> _
        Public Property Column2Width() As Integer
            Get
                Return CType(Me("Column2Width"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("Column2Width") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("290")> _
        Public Property Column3Width() As Integer
            Get
                Return CType(Me("Column3Width"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("Column3Width") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Module members can be reached without the module name, and HideModuleName keeps the module
    ''' name out of IntelliSense, so code writes My.Settings.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Public Module MySettingsProperty
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Public ReadOnly Property Settings() As Global.DownloaderXLLibrary.My.MySettings
            Get
                ' Returns MySettings.Default, so My.Settings and Default are the same synchronized
                ' instance and share every change.
                Return Global.DownloaderXLLibrary.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
