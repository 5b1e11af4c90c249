Imports System.Reflection

''' <summary>
''' Answers the dialogs that the program opens (InputBox, MsgBox, its own forms) as a user would.
''' Each answer is "text|button": the text is typed into the dialog's text boxes, then the button
''' of that caption is pressed, or the default button where none is named. Seen keeps each
''' dialog's message or caption.
''' </summary>
Friend Class Dialogs
    Private Shared m_Answers As New Queue(Of String)
    Private Shared WithEvents m_Timer As New Timer With {.Interval = 100}
    Friend Shared Seen As New List(Of String)
    Private Shared m_Activated As Form

    Friend Shared Sub Answer(ByVal ParamArray answers() As String)
        For Each a As String In answers
            m_Answers.Enqueue(a)
        Next
        m_Timer.Start()
    End Sub

    Private Shared Sub m_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
        Dim f As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Modal)
        If f Is Nothing OrElse m_Answers.Count = 0 Then Return
        If Not f Is m_Activated Then
            ' A window manager activates the dialog as it comes up; the answer follows on a later tick.
            m_Activated = f
            f.GetType().GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, New Object() {EventArgs.Empty})
            Return
        End If
        Dim parts() As String = m_Answers.Dequeue().Split("|"c)
        Dim message As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Seen.Add(If(message Is Nothing, f.Text, CStr(message.GetValue(f))))
        For Each box As TextBox In f.Controls.OfType(Of TextBox)()
            box.Text = parts(0)
        Next
        Dim button As Button = f.AcceptButton
        If parts.Length > 1 Then button = f.Controls.OfType(Of Button)().First(Function(b) b.Text = parts(1))
        button.PerformClick()
        If m_Answers.Count = 0 Then m_Timer.Stop()
    End Sub
End Class
