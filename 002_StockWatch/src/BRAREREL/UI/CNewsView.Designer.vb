Namespace BRAREREL.UI
Partial Class CNewsView
    Inherits System.Windows.Forms.Control

    Private WithEvents m_sb As VScrollBar

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        m_news = Nothing
        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
