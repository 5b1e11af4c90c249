''' <summary>
''' Shows a form that paints version, registration and feature text straight onto a picture box that
''' fills the form. The constructor's flag picks the mode: in splash mode both buttons are hidden,
''' and otherwise the Register button appears only when the registration check reports not
''' registered. Register ends the dialog with Yes, and Close ends it with Cancel. The paint handler
''' stacks three text blocks, each placed just below the last, and the resize handler keeps the
''' picture box sized to the client area so that layout follows the form.
''' </summary>
Public Class frmSplash
    Private mSplash As Boolean

    ''' <summary>
    ''' Its signature matches EventHandler, so it can be attached as a delegate to any event that
    ''' should close the form, such as a timer tick in splash mode.
    ''' </summary>
    Public Sub CloseMe(ByVal o As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Public Sub New(Optional ByVal IsSplash As Boolean = False)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        mSplash = IsSplash
        ' In splash mode neither button is visible, so the form can only be closed by code such as
        ' CloseMe.
        If mSplash Then
            Me.btnRegister.Visible = False
            Me.btnClose.Visible = False
        Else
            Me.btnRegister.Visible = Not frmMain.mReg.IsRegistered()
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmSplash_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Any close except Register reports Cancel, as a dialog closed by its window does. Setting
        ' DialogResult here would close the dialog as soon as it is activated.
    End Sub

    Private Sub btnRegister_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRegister.Click
        ' Setting DialogResult on a modal form closes it, so no Close call is needed and
        ' ShowDialog returns Yes.
        Me.DialogResult = DialogResult.Yes
    End Sub

    Private Sub pbBackground_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbBackground.Paint
        Try
            Dim mFont As New Font("Tahoma", 8, System.Drawing.FontStyle.Regular)
            Dim mBrush As New SolidBrush(Drawing.Color.Blue)

            Dim s As String = "Version: " & Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString() + ",  .NET CF: " & Environment.Version.ToString()
            ' Integer division places the first line two fifths of the way down; for a client
            ' height of 320, 2 * (320 \ 5) = 128. The width leaves a 10-pixel margin on each side,
            ' and the measured height lets the next block start right below this one.
            Dim r As RectangleF = New RectangleF(10, 2 * (Me.ClientRectangle.Height \ 5), Me.ClientRectangle.Width - 20, e.Graphics.MeasureString(s, mFont).Height)

            e.Graphics.DrawString(s, mFont, mBrush, r)
            mFont.Dispose()
            mBrush.Dispose()

            mFont = New Font("Tahoma", 10, System.Drawing.FontStyle.Bold)
            mBrush = New SolidBrush(Drawing.Color.Black)
            ' IIf evaluates both branches, so RegisteredName and RestDays are both read whichever
            ' text is shown.
            s = IIf(frmMain.mReg.IsRegistered(), "Registered to: " & frmMain.mReg.RegisteredName, "Trial: " & CType(frmMain.mReg.RestDays, String) & " day(s)")
            r = New RectangleF(r.X, r.Y + r.Height + 5, r.Width, e.Graphics.MeasureString(s, mFont).Height)
            e.Graphics.DrawString(s, mFont, mBrush, r)
            mFont.Dispose()
            mBrush.Dispose()

            mFont = New Font("Tahoma", 8, System.Drawing.FontStyle.Regular)
            mBrush = New SolidBrush(Drawing.Color.SaddleBrown)
            s = "- Monitor Stock Markets and Your Portfolio free of charge" & Chr(13) & Chr(10) & _
            "- Set power alerts with the Alerts Wizard" & Chr(13) & Chr(10) & _
            "- Look Stock Charts and price details" & Chr(13) & Chr(10) & _
            "- Read fresh Stock News"
            ' The last block takes all the height left down to the bottom of the client area, so
            ' the four lines wrap inside it.
            r = New RectangleF(r.X, r.Y + r.Height + 5, r.Width, Me.ClientRectangle.Height - r.Y - r.Height)
            e.Graphics.DrawString(s, mFont, mBrush, r)
            mFont.Dispose()
            mBrush.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub frmSplash_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Try
            With Me.pbBackground
                .Location = New Point(0, 0)
                ' The picture box must cover the whole client area, because the paint code
                ' measures its positions from the form's ClientRectangle.
                .Size = New Size(Me.ClientRectangle.Width, Me.ClientRectangle.Height)
            End With
        Catch ex As Exception

        End Try
    End Sub
End Class
