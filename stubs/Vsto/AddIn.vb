' Stand-in for the VSTO add-in runtime (Microsoft.Office.Tools.AddInBase and the Excel application
' factory): the host raises Startup/Shutdown and hands the add-in's Globals this factory.
Namespace Microsoft.Office.Tools
    Public Class AddInBase
        Inherits System.ComponentModel.Component
        Public Event Startup As EventHandler
        Public Event Shutdown As EventHandler

        Public Sub PerformStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Public Sub PerformShutdown()
            RaiseEvent Shutdown(Me, EventArgs.Empty)
        End Sub
    End Class
End Namespace

Namespace Microsoft.Office.Tools.Excel
    Public Class ApplicationFactory
        Private ReadOnly _ribbonFactory As New Ribbon.RibbonFactory

        Public Function GetRibbonFactory() As Ribbon.RibbonFactory
            Return _ribbonFactory
        End Function
    End Class
End Namespace
