' Drives an Excel ribbon that, on load, builds a language list from culture-named folders beside
' the add-in assembly, applies the saved language, and reads a per-user registry value to choose
' free or paid mode. The main buttons pass this product's group values to a manager object and
' then call one of its run methods. The manager is created on first use with the saved language
' and reused after that. FreeProgram is set during load, before any click handler copies it to the
' manager. The language drop-down stays hidden until the language button toggles it.
Imports Microsoft.Office.Tools.Ribbon
Imports System.Globalization
Imports DownloaderXLLibrary.DownloaderXLManager

Public Class DownloaderXLPackageRibbon

    ''' <summary>
    ''' Both product constants are copied onto the manager before every registration, run, custom
    ''' update or version check.
    ''' </summary>
    Private Const GroupProduct As Long = 96L
    Private Const GroupNameProduct As String = "DownloaderXLPro"

    ''' <summary>
    ''' The order matters: values rise from None to Region, so the `&gt;` test in LoadLanguages
    ''' keeps the closest match.
    ''' </summary>
    Public Enum EnumCultureMatch
        [None]
        [Language]
        [Neutral]
        [Region]
    End Enum

    Public Property TitleProduct As String

    ''' <summary>
    ''' Languages are loaded first so the interface language is applied before the title is set. In
    ''' free mode the registration button is hidden and the imported counter is reset to zero.
    ''' </summary>
    Private Sub DownloaderXLPackageRibbon_Load(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonUIEventArgs) Handles MyBase.Load
        LoadLanguages()
        FreeProgram = GetFreeFlagProgram()

        If FreeProgram Then
            TitleProduct = "DownloaderXL Free"
            Registration.Visible = False
            CountNotViewFreeForm = 0
        Else
            TitleProduct = "DownloaderXL Pro"
        End If
        DownloaderXLPackage.Label = TitleProduct

    End Sub

    Private Sub Registration_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Registration.Click
        ' Registration builds a new manager with no language argument instead of using the shared
        ' DownloaderXlManager instance.
        Dim registrationManager As New DownloaderXLLibrary.DownloaderXLManager
        registrationManager.GroupNameProduct = GroupNameProduct
        registrationManager.GroupProduct = GroupProduct

        registrationManager.RunRegistration()
    End Sub

    Private Sub btnAbout_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnAbout.Click
        Dim aboutForm As New AboutLibrary.AboutForm With {
            .AssemblyInfoProgect = New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(GetType(DownloaderXLPackageRibbon).Assembly)
            }
        aboutForm.ShowDialog()
    End Sub

    Private _dManager As DownloaderXLLibrary.DownloaderXLManager
    ''' <summary>
    ''' The manager is built once, with the language saved at first access. A later language change
    ''' does not rebuild it.
    ''' </summary>
    Public ReadOnly Property DownloaderXlManager As DownloaderXLLibrary.DownloaderXLManager
        Get
            If _dManager Is Nothing Then
                _dManager = New DownloaderXLLibrary.DownloaderXLManager(My.Settings.Language)
            End If
            Return _dManager
        End Get
    End Property

    Private Sub btnDownloaderXL_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnDownloaderXL.Click
        With DownloaderXlManager
            .GroupNameProduct = GroupNameProduct
            .GroupProduct = GroupProduct
            ' Copies the free flag read at load onto the manager so the run sees the same mode as
            ' the ribbon.
            DownloaderXLManager.FreeProgram = FreeProgram
            .RunManager()
        End With
    End Sub

    Private Sub btnCustomUpdate_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnCustomUpdate.Click
        With DownloaderXlManager
            .GroupNameProduct = GroupNameProduct
            .GroupProduct = GroupProduct
            DownloaderXLManager.FreeProgram = FreeProgram
            .RunCustomUpdate()
        End With
    End Sub

    Private Sub btnNewVersion_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnNewVersion.Click
        With DownloaderXlManager
            .GroupNameProduct = GroupNameProduct
            .GroupProduct = GroupProduct
            .RunAutoupdate(True)
        End With
    End Sub

    Private Sub LoadLanguages()
        Dim bestMatch As EnumCultureMatch = EnumCultureMatch.None

        ' CodeBase is a file URI; its local path gives the add-in's folder.
        Dim aPath As String = IO.Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly.CodeBase).LocalPath)
        Dim aListDirectoriesCultureName As New List(Of String)

        Dim found As EnumCultureMatch = EnumCultureMatch.None
        Dim current As CultureInfo = My.Settings.Language
        ' Two-letter folders such as "de" are listed before region folders such as "de-AT", so
        ' they take the first drop-down positions.
        aListDirectoriesCultureName.AddRange(IO.Directory.GetDirectories(aPath, "??"))
        aListDirectoriesCultureName.AddRange(IO.Directory.GetDirectories(aPath, "??-??*"))
        Dim paired As Integer = 0
        Dim i As Integer = 0

        For Each cultureFolder As String In aListDirectoriesCultureName

            ' A folder name that is not a culture makes the CultureInfo constructor throw. The
            ' message is shown, and because i is not advanced, no item slot is used.
            Try
                Dim cultureName = IO.Path.GetFileName(cultureFolder)
                Dim c As New CultureInfo(cultureName)
                ' Each valid culture folder fills the next item by position; past the two items
                ' made in the designer, a new one is added for it.
                If i >= cboxLanguage.Items.Count Then cboxLanguage.Items.Add(Globals.Factory.GetRibbonFactory().CreateRibbonDropDownItem)
                cboxLanguage.Items.Item(i).Label = c.EnglishName
                cboxLanguage.Items.Item(i).Tag = c

                ' For example, with "de-DE" saved, folder "de-DE" gives Region, "de" gives
                ' Neutral, and "de-AT" gives Language.
                If current.Equals(c) Then
                    found = EnumCultureMatch.Region
                ElseIf c.TwoLetterISOLanguageName = current.TwoLetterISOLanguageName Then
                    found = If(c.IsNeutralCulture, EnumCultureMatch.Neutral, EnumCultureMatch.Language)
                    If found > bestMatch Then
                        bestMatch = found
                    End If
                    paired += 1
                End If
                i += 1

            Catch ex As Exception
                MsgBox(ex.Message, , TitleProduct)
            End Try

        Next

        ' The selection comes from the saved index, not from the match search. That index must
        ' point at a filled item whose Tag holds a CultureInfo, or the cast on the next line
        ' fails.
        cboxLanguage.SelectedItemIndex = My.Settings.LanguageIndex
        LanguageManager.ChangeInterfaceLangugae(CType(cboxLanguage.SelectedItem.Tag, CultureInfo))
        cboxLanguage.Visible = False
    End Sub

    Private Sub cboxLanguage_SelectionChanged(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles cboxLanguage.SelectionChanged
        ' The language is applied first. Then both the index and the culture are saved, so the
        ' next load restores the same item.
        LanguageManager.ChangeInterfaceLangugae(CType(cboxLanguage.SelectedItem.Tag, CultureInfo))
        My.Settings.LanguageIndex = cboxLanguage.SelectedItemIndex
        My.Settings.Language = CType(cboxLanguage.SelectedItem.Tag, CultureInfo)
        My.Settings.Save()
        cboxLanguage.Visible = False

    End Sub

    Private Sub btnLanguage_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnLanguage.Click
        cboxLanguage.Visible = Not cboxLanguage.Visible
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnHelp.Click

        ' The help file is looked up in the same folder as the executing assembly.
        Dim helpFile As String = IO.Path.Combine(IO.Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly.GetName().CodeBase).LocalPath), "DownloaderXL.chm")
        System.Windows.Forms.Help.ShowHelp(Nothing, helpFile, System.Windows.Forms.HelpNavigator.TableOfContents)
    End Sub

    ''' <summary>
    ''' Set once in Load and read by the manager-based click handlers.
    ''' </summary>
    Public Property FreeProgram As Boolean

    ''' <summary>
    ''' Returns True only when the named value under the current-user key reads as the string "1". A
    ''' missing key, a missing value, any other value or any exception leaves it False.
    ''' </summary>
    Private Function GetFreeFlagProgram() As Boolean

        GetFreeFlagProgram = False
        Try
            Dim RegistryKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\BRAREREL\DownloaderXLPro\")

            If Not RegistryKey Is Nothing Then

                If CType(RegistryKey.GetValue("FreeProgram"), String) = "1" Then
                    GetFreeFlagProgram = True
                End If

            End If
        Catch ex As Exception

        End Try

    End Function


End Class
