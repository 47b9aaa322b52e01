Imports DownloaderXLLibrary

''' <summary>The ribbon's jobs, through its buttons as the Excel host raises them.</summary>
Public Class RibbonTests
    ''' <summary>
    ''' Runs the click inside Dialogs.During and returns the forms it collected, so each test
    ''' asserts on exactly the dialogs that one click raised, in the order they appeared.
    ''' </summary>
    Private Shared Function Clicked(host As Host, name As String) As List(Of Form)
        Return Dialogs.During(Sub() host.Click(name))
    End Function

    <Fact>
    Public Sub LoadShowsTheEditionFromTheRegistryAndAppliesTheSavedLanguage()
        ' The test expects the UI culture to become de only while a de folder sits beside the
        ' add-in assembly, so the folder is created before the free host loads.
        Dim folder = IO.Path.Combine(IO.Path.GetDirectoryName(New Uri(GetType(DownloaderXLPackage2010.ThisAddIn).Assembly.CodeBase).LocalPath), "de")
        IO.Directory.CreateDirectory(folder)
        Try
            Using free As New Host(True)
                Assert.Equal("DownloaderXL Free", free.Control("DownloaderXLPackage").Label)
                Assert.False(free.Control("Registration").Visible)
                Assert.Equal("de", Threading.Thread.CurrentThread.CurrentUICulture.Name)
                Assert.Same(free.Excel, MyExcelProperties.MyExcel)
            End Using
        Finally
            ' Removing the folder and resetting the culture in Finally keeps de from leaking into
            ' the pro host below or into other tests; Directory.Delete throws if the folder is not
            ' empty.
            IO.Directory.Delete(folder)
            Threading.Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.InvariantCulture
        End Try
        Using pro As New Host(False)
            Assert.Equal("DownloaderXL Pro", pro.Control("DownloaderXLPackage").Label)
            Assert.True(pro.Control("Registration").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ManagerInTheProEditionStopsAtTheRefusedLicence()
        Using host As New Host(False)
            Dim seen = Clicked(host, "btnDownloaderXL")
            ' A pro click yields exactly two forms: the trial-expired message first, then the
            ' registration form, and no manager window stays open.
            Assert.Equal(2, seen.Count)
            Assert.Equal(DownloaderXLManager.TextTrialExpired, Dialogs.MessageText(seen(0)))
            Assert.IsType(Of RegistrationForm.RegistrationForm)(seen(1))
            Assert.Empty(Host.OpenWindows())
        End Using
    End Sub

    <Fact>
    Public Sub ManagerInTheFreeEditionSeedsTheListOpensTheWindowAndRemindsEverySixthTime()
        Using host As New Host(True)
            Assert.Empty(Clicked(host, "btnDownloaderXL"))
            Dim window = Assert.IsType(Of DownloaderXLForm)(Host.OpenWindows().Single())
            Assert.True(window.Visible)
            ' The first free click clears OneStartSearchXL and leaves exactly one entry in
            ' ArrayDataGridView.
            Assert.False(DownloaderXLLibrary.My.MySettings.Default.OneStartSearchXL)
            Assert.Single(DownloaderXLLibrary.My.MySettings.Default.ArrayDataGridView)
            ' Clicks two to five raise no dialog, so the reminder below appears on the sixth
            ' click.
            For i = 2 To 5
                Assert.Empty(Clicked(host, "btnDownloaderXL"))
            Next
            Dim reminder = Assert.IsType(Of FreeProgramForm)(Clicked(host, "btnDownloaderXL").Single())
            Assert.Contains(DownloaderXLManager.textRestrictionsFreeMessage, reminder.GetLabelWarningMessage().Text)
            ' The reminder click opens no second window; the one open window is still the same
            ' instance.
            Assert.Same(window, Host.OpenWindows().Single())
        End Using
    End Sub

    <Fact>
    Public Sub CustomUpdateRunsTheSameChecksAndOpensItsWindow()
        Using free As New Host(True)
            Assert.Empty(Clicked(free, "btnCustomUpdate"))
            Assert.IsType(Of CustomUpdateForm)(Host.OpenWindows().Single())
        End Using
        Using pro As New Host(False)
            ' Last is used because the licence message comes before the registration form, as in
            ' the manager test.
            Assert.IsType(Of RegistrationForm.RegistrationForm)(Clicked(pro, "btnCustomUpdate").Last())
            Assert.Empty(Host.OpenWindows())
        End Using
    End Sub

    <Fact>
    Public Sub RegistrationShowsTheRefusingDialog()
        Using pro As New Host(False)
            Assert.IsType(Of RegistrationForm.RegistrationForm)(Clicked(pro, "Registration").Single())
        End Using
    End Sub

    <Fact>
    Public Sub AboutCheckForNewVersionAndHelp()
        Using host As New Host(True)
            Dim about = Assert.IsType(Of AboutLibrary.AboutForm)(Clicked(host, "btnAbout").Single())
            Assert.Equal("DownloaderXLPackage2010", about.Text)
            Assert.IsType(Of AboutLibrary.AutoupdateForm)(Clicked(host, "btnNewVersion").Single())
            ' Help raises no form.
            Assert.Empty(Clicked(host, "btnHelp"))
        End Using
    End Sub
End Class
