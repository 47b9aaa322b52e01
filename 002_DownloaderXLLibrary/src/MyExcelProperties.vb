Namespace DownloaderXLLibrary
    ''' <summary>
    ''' The Excel application the library works in; the add-in sets it at start-up.
    ''' </summary>
    Public Module MyExcelProperties
        Public MyExcel As Microsoft.Office.Interop.Excel.Application
    End Module
End Namespace
