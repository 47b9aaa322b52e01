Imports System.Threading

''' <summary>
''' Answers the modal windows a call opens: each one is handed to the check while it is shown,
''' then closed, so the call returns. Runs on the test's own thread through a WinForms timer,
''' which ticks inside the modal message loop.
''' </summary>
Public Class Dialogs
    Implements IDisposable

    Public ReadOnly Seen As New List(Of Form)
    ''' <summary>True when a window of the call's own type was still open after the wait, and was closed.</summary>
    Public Hung As Boolean
    Private ReadOnly _timer As New Windows.Forms.Timer With {.Interval = 20}
    Private ReadOnly _check As Action(Of Form)
    Private ReadOnly _own As Type
    Private ReadOnly _wait As Integer
    Private ReadOnly _clock As Stopwatch = Stopwatch.StartNew()

    ''' <summary>Windows of type own (a dialog that closes itself) are left alone for wait milliseconds.</summary>
    Public Sub New(Optional check As Action(Of Form) = Nothing, Optional own As Type = Nothing, Optional wait As Integer = 20000)
        _check = check
        _own = own
        _wait = wait
        AddHandler _timer.Tick, AddressOf Tick
        _timer.Start()
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If _own IsNot Nothing AndAlso _own.IsInstanceOfType(f) Then
                If f.Visible AndAlso _clock.ElapsedMilliseconds > _wait Then
                    Hung = True
                    f.Close()
                End If
            ElseIf f.Modal AndAlso f.Visible AndAlso Not Seen.Contains(f) Then
                Seen.Add(f)
                If _check IsNot Nothing Then _check(f)
                f.Close()
            End If
        Next
    End Sub

    ''' <summary>Runs the action, answering the modal windows it opens; returns them in order.</summary>
    Public Shared Function During(action As Action, Optional check As Action(Of Form) = Nothing) As List(Of Form)
        Using d As New Dialogs(check)
            action()
            Return d.Seen
        End Using
    End Function

    ''' <summary>The texts of every control on the form, joined, for assertions.</summary>
    Public Shared Function AllText(f As Control) As String
        Return f.Text & vbLf & String.Join(vbLf, f.Controls.Cast(Of Control)().Select(Function(c) AllText(c)))
    End Function

    ''' <summary>A message box's text (Mono keeps it in a private field of its message form).</summary>
    Public Shared Function MessageText(f As Form) As String
        Dim field = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return If(field Is Nothing, Nothing, CStr(field.GetValue(f)))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Stop()
        _timer.Dispose()
    End Sub
End Class
