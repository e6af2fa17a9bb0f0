Imports System.Reflection

''' <summary>
''' Watches for the message boxes a rule shows while the host waits on it: it notes each box's
''' text and closes it, pressing the button named by the next answer, or the first button.
''' </summary>
Public Class DialogWatcher
    Implements IDisposable

    Private ReadOnly m_Timer As New Timer With {.Interval = 100}
    Private ReadOnly m_Answers As Queue(Of String)
    Public ReadOnly Property Shown As New List(Of String)

    Public Sub New(ByVal Answers As Queue(Of String))
        m_Answers = Answers
        AddHandler m_Timer.Tick, AddressOf Look
        m_Timer.Start()
    End Sub

    Private Sub Look(ByVal sender As Object, ByVal e As EventArgs)
        For Each Box As Form In Application.OpenForms
            If Not Box.Modal Then Continue For
            Dim Message As FieldInfo = Box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim Buttons As List(Of Button) = (From B In Box.Controls.OfType(Of Button)() Where B.Visible).ToList()
            Shown.Add(Box.Text & ": " & If(Message?.GetValue(Box), String.Join(" / ", From B In Buttons Select B.Text)))
            Dim Answer As String = If(m_Answers.Count > 0, m_Answers.Dequeue(), Nothing)
            Dim Pressed As Button = Buttons.FirstOrDefault(Function(B) Answer Is Nothing OrElse B.Text = Answer)
            If Pressed IsNot Nothing Then Pressed.PerformClick() Else Box.Close()
            Exit For
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Timer.Dispose()
    End Sub
End Class
