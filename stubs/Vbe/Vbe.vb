' Stand-in for the VBA editor's interop library (Microsoft.Vbe.Interop): a workbook's VBA project as
' components that hold lines of code, with procedures found by their Sub/Function/Property lines. Nothing runs the code.
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

<Assembly: InternalsVisibleTo("Microsoft.Office.Interop.Excel")>

Namespace Microsoft.Vbe.Interop
    Public Enum vbext_ProcKind
        vbext_pk_Proc = 0
        vbext_pk_Let = 1
        vbext_pk_Set = 2
        vbext_pk_Get = 3
    End Enum

    <ComImport, Guid("6A1E0B01-7C3D-4E55-9A10-000000000001")>
    Public Interface VBProject
        ReadOnly Property VBComponents As VBComponents
    End Interface

    <ComImport, Guid("6A1E0B01-7C3D-4E55-9A10-000000000002")>
    Public Interface VBComponents
        Inherits IEnumerable
        Function Item(index As Object) As VBComponent
    End Interface

    <ComImport, Guid("6A1E0B01-7C3D-4E55-9A10-000000000003")>
    Public Interface VBComponent
        ReadOnly Property Name As String
        ReadOnly Property CodeModule As CodeModule
    End Interface

    <ComImport, Guid("6A1E0B01-7C3D-4E55-9A10-000000000004")>
    Public Interface _CodeModule
        ReadOnly Property CountOfLines As Integer
        ReadOnly Property Lines(StartLine As Integer, Count As Integer) As String
        Sub InsertLines(Line As Integer, [String] As String)
        Sub DeleteLines(StartLine As Integer, Optional Count As Integer = 1)
        ReadOnly Property ProcStartLine(ProcName As String, ProcKind As vbext_ProcKind) As Integer
        ReadOnly Property ProcCountLines(ProcName As String, ProcKind As vbext_ProcKind) As Integer
    End Interface

    <ComImport, Guid("6A1E0B01-7C3D-4E55-9A10-000000000005")>
    Public Interface CodeModule
        Inherits _CodeModule
    End Interface

    Public Class VBProjectClass
        Implements VBProject
        Public ReadOnly Property VBComponents As VBComponents = New VBComponentsClass() Implements VBProject.VBComponents

        Friend Sub New()
        End Sub
    End Class

    Public Class VBComponentsClass
        Implements VBComponents
        Friend ReadOnly List As New List(Of VBComponentClass)

        Friend Sub New()
        End Sub

        ''' <summary>By 1-based position or by name (case-insensitive); anything else throws, as the editor does.</summary>
        Public Function Item(index As Object) As VBComponent Implements VBComponents.Item
            If TypeOf index Is String Then
                Dim found = List.Find(Function(c) String.Equals(c.Name, CStr(index), StringComparison.OrdinalIgnoreCase))
                If found IsNot Nothing Then Return found
            ElseIf index IsNot Nothing AndAlso IsNumeric(index) AndAlso CInt(index) >= 1 AndAlso CInt(index) <= List.Count Then
                Return List(CInt(index) - 1)
            End If
            Throw New COMException("Subscript out of range", &H8002000B)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToArray().GetEnumerator()
        End Function

        Friend Function Add(name As String) As VBComponentClass
            Dim component As New VBComponentClass(name)
            List.Add(component)
            Return component
        End Function
    End Class

    Public Class VBComponentClass
        Implements VBComponent
        Public ReadOnly Property Name As String Implements VBComponent.Name
        Public ReadOnly Property CodeModule As CodeModule = New CodeModuleClass() Implements VBComponent.CodeModule

        Friend Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class CodeModuleClass
        Implements CodeModule
        Private Shared ReadOnly Declaration As New Regex("^\s*(?:(?:Public|Private|Friend)\s+)?(?:Static\s+)?(?:Sub|Function|Property\s+(Get|Let|Set))\s+(\w+)\s*(?:\(|$)", RegexOptions.IgnoreCase)
        Private Shared ReadOnly EndLine As New Regex("^\s*End\s+(?:Sub|Function|Property)\b", RegexOptions.IgnoreCase)
        Private ReadOnly _lines As New List(Of String)

        Friend Sub New()
        End Sub

        Public ReadOnly Property CountOfLines As Integer Implements _CodeModule.CountOfLines
            Get
                Return _lines.Count
            End Get
        End Property

        Public ReadOnly Property Lines(StartLine As Integer, Count As Integer) As String Implements _CodeModule.Lines
            Get
                If StartLine < 1 OrElse Count < 0 Then Throw BadArgument()
                Return String.Join(vbCrLf, _lines.Skip(StartLine - 1).Take(Count))
            End Get
        End Property

        ''' <summary>Text may hold several lines; a line number past the end appends.</summary>
        Public Sub InsertLines(Line As Integer, [String] As String) Implements _CodeModule.InsertLines
            If Line < 1 Then Throw BadArgument()
            _lines.InsertRange(Math.Min(Line, _lines.Count + 1) - 1, Regex.Split(If([String], ""), "\r\n|\r|\n"))
        End Sub

        Public Sub DeleteLines(StartLine As Integer, Optional Count As Integer = 1) Implements _CodeModule.DeleteLines
            If StartLine < 1 OrElse Count < 0 OrElse StartLine + Count - 1 > _lines.Count Then Throw BadArgument()
            _lines.RemoveRange(StartLine - 1, Count)
        End Sub

        ''' <summary>
        ''' Returns the declaration line itself, which is what the VBA editor's ProcBodyLine gives.
        ''' The editor's ProcStartLine instead returns the first line of the procedure's block,
        ''' which includes the comment and blank lines above the declaration.
        ''' </summary>
        Public ReadOnly Property ProcStartLine(ProcName As String, ProcKind As vbext_ProcKind) As Integer Implements _CodeModule.ProcStartLine
            Get
                Dim count As Integer
                Return Found(FindProc(ProcName, ProcKind, count))
            End Get
        End Property

        ''' <summary>
        ''' Counts from the declaration through the End line. The editor's ProcCountLines also
        ''' counts the comment and blank lines above the declaration, so it can be larger than this
        ''' stub's result.
        ''' </summary>
        Public ReadOnly Property ProcCountLines(ProcName As String, ProcKind As vbext_ProcKind) As Integer Implements _CodeModule.ProcCountLines
            Get
                Dim count As Integer
                Found(FindProc(ProcName, ProcKind, count))
                Return count
            End Get
        End Property

        ''' <summary>
        ''' 1-based line of the procedure's declaration, or 0. count runs to its End line; a procedure
        ''' without one ends before the next declaration or at the module's end.
        ''' </summary>
        Friend Function FindProc(name As String, kind As vbext_ProcKind, ByRef count As Integer) As Integer
            For i = 0 To _lines.Count - 1
                Dim m = Declaration.Match(_lines(i))
                If m.Success AndAlso String.Equals(m.Groups(2).Value, name, StringComparison.OrdinalIgnoreCase) AndAlso
                   Array.IndexOf({"", "let", "set", "get"}, m.Groups(1).Value.ToLowerInvariant()) = kind Then
                    Dim j = i + 1
                    Do While j < _lines.Count AndAlso Not Declaration.IsMatch(_lines(j))
                        j += 1
                        If EndLine.IsMatch(_lines(j - 1)) Then Exit Do
                    Loop
                    count = j - i
                    Return i + 1
                End If
            Next
            Return 0
        End Function

        Private Shared Function Found(line As Integer) As Integer
            If line = 0 Then Throw New COMException("Sub or Function not defined", &H800A0023)
            Return line
        End Function

        Private Shared Function BadArgument() As Exception
            Return New COMException("Invalid procedure call or argument", &H800A0005)
        End Function
    End Class
End Namespace
