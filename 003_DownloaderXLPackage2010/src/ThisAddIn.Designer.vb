''' <summary>
''' The add-in's entry class: the VSTO runtime creates it with the host's Excel and its factory,
''' then raises Startup.
''' </summary>
Partial Public NotInheritable Class ThisAddIn
    Inherits Microsoft.Office.Tools.AddInBase

    Friend WithEvents Application As Microsoft.Office.Interop.Excel.Application

    Public Sub New(ByVal factory As Microsoft.Office.Tools.Excel.ApplicationFactory, ByVal application As Microsoft.Office.Interop.Excel.Application)
        Globals.Factory = factory
        Globals.ThisAddIn = Me
        Me.Application = application
    End Sub

End Class

Friend NotInheritable Class Globals
    Friend Shared Property ThisAddIn As ThisAddIn
    Friend Shared Property Factory As Microsoft.Office.Tools.Excel.ApplicationFactory
End Class
