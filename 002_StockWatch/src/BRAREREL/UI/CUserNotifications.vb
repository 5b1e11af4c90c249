Namespace BRAREREL.UI
''' <summary>
''' Stands for the device's notification bubble: shows a caption and a text in a small window
''' that does not block the program.
''' </summary>
Public Class CUserNotifications

    Public Shared Sub NotifyDialog(ByVal Caption As String, ByVal Text As String, ByVal [When] As DateTime)
        Dim f As New Form
        Dim lbl As New Label
        f.Text = Caption
        f.Size = New Size(240, 100)
        f.TopMost = True
        lbl.Dock = DockStyle.Fill
        lbl.Text = Text
        f.Controls.Add(lbl)
        f.Show()
    End Sub
End Class
End Namespace
