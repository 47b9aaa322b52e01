Partial Class DownloaderXLPackageRibbon
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim RibbonDropDownItemImpl1 As Microsoft.Office.Tools.Ribbon.RibbonDropDownItem = Globals.Factory.GetRibbonFactory().CreateRibbonDropDownItem
        Dim RibbonDropDownItemImpl2 As Microsoft.Office.Tools.Ribbon.RibbonDropDownItem = Globals.Factory.GetRibbonFactory().CreateRibbonDropDownItem
        Me.Tab1 = Globals.Factory.GetRibbonFactory().CreateRibbonTab
        Me.DownloaderXLPackage = Globals.Factory.GetRibbonFactory().CreateRibbonGroup
        Me.btnDownloaderXL = Globals.Factory.GetRibbonFactory().CreateRibbonButton
        Me.btnCustomUpdate = Globals.Factory.GetRibbonFactory().CreateRibbonButton
        Me.cboxLanguage = Globals.Factory.GetRibbonFactory().CreateRibbonDropDown
        Me.MenuTools = Globals.Factory.GetRibbonFactory().CreateRibbonMenu
        Me.Registration = Globals.Factory.GetRibbonFactory().CreateRibbonButton
        Me.btnLanguage = Globals.Factory.GetRibbonFactory().CreateRibbonButton
        Me.btnNewVersion = Globals.Factory.GetRibbonFactory().CreateRibbonButton
        Me.btnAbout = Globals.Factory.GetRibbonFactory().CreateRibbonButton
        Me.btnHelp = Globals.Factory.GetRibbonFactory().CreateRibbonButton
        Me.btrRTQuotesXL = Globals.Factory.GetRibbonFactory().CreateRibbonButton
        Me.Tab1.SuspendLayout()
        Me.DownloaderXLPackage.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tab1
        '
        Me.Tab1.ControlId.ControlIdType = Microsoft.Office.Tools.Ribbon.RibbonControlIdType.Office
        Me.Tab1.Groups.Add(Me.DownloaderXLPackage)
        Me.Tab1.Label = "TabAddIns"
        Me.Tab1.Name = "Tab1"
        '
        'DownloaderXLPackage
        '
        Me.DownloaderXLPackage.Items.Add(Me.btnDownloaderXL)
        Me.DownloaderXLPackage.Items.Add(Me.btnCustomUpdate)
        Me.DownloaderXLPackage.Items.Add(Me.cboxLanguage)
        Me.DownloaderXLPackage.Items.Add(Me.MenuTools)
        Me.DownloaderXLPackage.Label = "DownloaderXL Pro"
        Me.DownloaderXLPackage.Name = "DownloaderXLPackage"
        '
        'btnDownloaderXL
        '
        Me.btnDownloaderXL.Label = "DownloaderXL Manager"
        Me.btnDownloaderXL.Name = "btnDownloaderXL"
        '
        'btnCustomUpdate
        '
        Me.btnCustomUpdate.Label = "Custom Update"
        Me.btnCustomUpdate.Name = "btnCustomUpdate"
        '
        'cboxLanguage
        '
        RibbonDropDownItemImpl1.Label = "Item0"
        RibbonDropDownItemImpl2.Label = "Item1"
        Me.cboxLanguage.Items.Add(RibbonDropDownItemImpl1)
        Me.cboxLanguage.Items.Add(RibbonDropDownItemImpl2)
        Me.cboxLanguage.Label = "Language"
        Me.cboxLanguage.Name = "cboxLanguage"
        Me.cboxLanguage.Visible = False
        '
        'MenuTools
        '
        Me.MenuTools.Items.Add(Me.Registration)
        Me.MenuTools.Items.Add(Me.btnLanguage)
        Me.MenuTools.Items.Add(Me.btnNewVersion)
        Me.MenuTools.Items.Add(Me.btnAbout)
        Me.MenuTools.Items.Add(Me.btnHelp)
        Me.MenuTools.Label = "Tools"
        Me.MenuTools.Name = "MenuTools"
        '
        'Registration
        '
        Me.Registration.Image = My.Resources.Resources.Reg
        Me.Registration.Label = "Registration"
        Me.Registration.Name = "Registration"
        Me.Registration.ShowImage = True
        '
        'btnLanguage
        '
        Me.btnLanguage.Label = "Language"
        Me.btnLanguage.Name = "btnLanguage"
        Me.btnLanguage.ShowImage = True
        Me.btnLanguage.Visible = False
        '
        'btnNewVersion
        '
        Me.btnNewVersion.Image = My.Resources.Resources.NewVersion
        Me.btnNewVersion.Label = "Check for new version"
        Me.btnNewVersion.Name = "btnNewVersion"
        Me.btnNewVersion.ShowImage = True
        '
        'btnAbout
        '
        Me.btnAbout.Image = My.Resources.Resources.ico859
        Me.btnAbout.Label = "About"
        Me.btnAbout.Name = "btnAbout"
        Me.btnAbout.ShowImage = True
        '
        'btnHelp
        '
        Me.btnHelp.Image = My.Resources.Resources.help
        Me.btnHelp.Label = "Help"
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.ShowImage = True
        '
        'btrRTQuotesXL
        '
        Me.btrRTQuotesXL.Label = "RTQuotesXL"
        Me.btrRTQuotesXL.Name = "btrRTQuotesXL"
        '
        'DownloaderXLPackageRibbon
        '
        Me.Name = "DownloaderXLPackageRibbon"
        Me.RibbonType = "Microsoft.Excel.Workbook"
        Me.Tabs.Add(Me.Tab1)
        Me.Tab1.ResumeLayout(False)
        Me.Tab1.PerformLayout()
        Me.DownloaderXLPackage.ResumeLayout(False)
        Me.DownloaderXLPackage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Tab1 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents DownloaderXLPackage As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents btnDownloaderXL As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Registration As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btnAbout As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents cboxLanguage As Microsoft.Office.Tools.Ribbon.RibbonDropDown
    Friend WithEvents btrRTQuotesXL As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btnCustomUpdate As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents MenuTools As Microsoft.Office.Tools.Ribbon.RibbonMenu
    Friend WithEvents btnLanguage As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btnHelp As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btnNewVersion As Microsoft.Office.Tools.Ribbon.RibbonButton

End Class

<System.Diagnostics.DebuggerNonUserCode()> _
<System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "15.0.0.0")> _
Friend NotInheritable Class ThisRibbonCollection
    Inherits Microsoft.Office.Tools.Ribbon.RibbonCollectionBase

    <System.Diagnostics.DebuggerNonUserCode()> _
    Friend ReadOnly Property DownloaderXLPackageRibbon() As DownloaderXLPackageRibbon
        Get
            Return Me.GetRibbon(Of DownloaderXLPackageRibbon)()
        End Get
    End Property

    Friend Sub New(ByVal factory As Microsoft.Office.Tools.Ribbon.RibbonFactory)
        MyBase.New(factory)
    End Sub
End Class
