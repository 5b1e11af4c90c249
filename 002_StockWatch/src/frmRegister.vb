''' <summary>
''' A registration dialog that enables the input panel and focuses the name box whenever it
''' activates; the buttons set DialogResult, which closes the form when shown with ShowDialog.
''' </summary>
Public Class frmRegister
    Inherits System.Windows.Forms.Form

#Region "Methods"
    Private Sub btnRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRegister.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub EnableInputPannel(ByVal enable As Boolean)
        ' Any exception from setting Enabled is discarded, so activation still goes on to focus
        ' the name box.
        Try
            InputPanel.Enabled = enable
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Events"

    Private Sub frmRegister_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Called on every activation, not just the first, so the panel is re-enabled each time the
        ' dialog regains focus.
        EnableInputPannel(True)
        txtName.Focus()
    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

#End Region
End Class
