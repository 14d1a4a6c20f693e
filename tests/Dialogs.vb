' Answers the modal message boxes that the program opens while a test runs, so that nothing waits for a
' person: each box's text is recorded and it is closed with the next queued answer (OK when none is queued).
' A window still open a minute after Watch ends its message loop, so that a broken job fails instead of hanging.
Public Module Dialogs
    Public ReadOnly Seen As New List(Of String)
    Public ReadOnly Answers As New Queue(Of DialogResult)
    'Other modal windows, by name: each is handed once to its handler, which closes it.
    Public ReadOnly Handlers As New Dictionary(Of String, Action(Of Form))
    Private WithEvents tmrAnswer As Timer
    Private dStarted As Date

    Public Sub Watch()
        Seen.Clear()
        Answers.Clear()
        Handlers.Clear()
        If tmrAnswer Is Nothing Then
            tmrAnswer = New Timer() With {.Interval = 100}
        End If
        dStarted = Now
        tmrAnswer.Start()
    End Sub

    Private Sub tmrAnswer_Tick(sender As Object, e As EventArgs) Handles tmrAnswer.Tick
        If Now > dStarted.AddMinutes(1) Then
            Seen.Add("(timed out)")
            tmrAnswer.Stop()
            Application.ExitThread()
        End If
        For Each frm As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form))
            If frm.GetType().Name = "MessageBoxForm" AndAlso frm.Visible Then
                Seen.Add(CStr(frm.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm)))
                frm.DialogResult = If(Answers.Count > 0, Answers.Dequeue(), DialogResult.OK)
            ElseIf frm.Visible AndAlso Handlers.ContainsKey(frm.Name) Then
                Dim handler = Handlers(frm.Name)
                Handlers.Remove(frm.Name)
                handler(frm)
            End If
        Next
    End Sub
End Module
