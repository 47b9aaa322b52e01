' Both functions add a worksheet to the active workbook of the Excel instance held in
' MyExcelProperties, matching sheet names case-insensitively. One adds the given name only when no
' sheet has it; the other appends a counter until the name is free and returns the name it used.
' On an error the message is shown in a box and the function returns its input unchanged.
Option Strict Off
Option Explicit On
Imports Microsoft.Office.Interop
Namespace DownloaderXLLibrary
Partial Public Class DownloaderForm
	Inherits System.Windows.Forms.Form
	Private Const ErrMsgBoxTitle As String = DownloaderXLManager.TitleProject
#Region " Methods that deal with Excel Properties "
	''' <summary>
	''' Returns path as given whether or not a sheet was added, and an empty path adds nothing.
	''' </summary>
	Private Function EnsureSheetExists(ByRef path As String) As String
		EnsureSheetExists = path
		Dim Found As Boolean
		Dim n As Integer
		Try
			Found = False
			If Len(path) > 0 Then
				With MyExcelProperties.MyExcel.ActiveWorkbook.Worksheets
					For n = 1 To .Count
						If StrComp(.Item(n).Name.ToString, path, CompareMethod.Text) = 0 Then
							Found = True
							Exit For
						End If
					Next n
					If Found = False Then
						.Add().Name = path
					End If
				End With
			End If
		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.OkOnly, ErrMsgBoxTitle)
		End Try
	End Function

	Private Function CreateUniqueSheet(ByRef InString As String) As String
		CreateUniqueSheet = InString
		Dim Found As Boolean
		Dim n As Integer
		Dim NewName As String
		Dim xn As Integer
		Try
			Found = False
			NewName = Nothing
			n = 1
			If Len(InString) > 0 Then
				Dim xApp As Excel.Application = MyExcelProperties.MyExcel
				Dim aWb As Excel.Workbook = xApp.ActiveWorkbook
				NewName = InString
				Dim xSheets As Excel.Sheets
				Do
					Found = False
					' The sheets are read again on each pass, so with Data and Data(1) taken, the
					' loop tries Data(1), then Data(2), and adds Data(2).
					xSheets = aWb.Worksheets
					For xn = 1 To xSheets.Count
						If StrComp(xSheets.Item(xn).Name.ToString, NewName, CompareMethod.Text) = 0 Then
							Found = True
							Exit For
						End If
					Next xn
					If Not Found Then
						Exit Do
					End If
					' The counter is appended to InString, not to the last try: "Data", then
					' "Data(1)", "Data(2)".
					NewName = InString & "(" & n & ")"
					n += 1
				Loop
				xSheets.Add().Name = NewName
				xSheets = Nothing
				aWb = Nothing
				xApp = Nothing
				CreateUniqueSheet = NewName
			End If
		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.OkOnly, ErrMsgBoxTitle)
		End Try
	End Function
#End Region
End Class
End Namespace
