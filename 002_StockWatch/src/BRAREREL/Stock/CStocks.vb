Namespace BRAREREL.Stock

Partial Public Class CStocks

    ''' <summary>
    ''' Stops the download timer started by StartDownloadTimer. Raises DownloadStopped whether or
    ''' not a timer was running.
    ''' </summary>
    Public Sub StopDownloadTimer()
        If Not m_Timer Is Nothing Then
            m_Timer.Enabled = False
        End If
        m_Downloading = False
        RaiseEvent DownloadStopped()
    End Sub

    ''' <summary>
    ''' The thread started by StartDownloadData: downloads every m_SleepInterval seconds while
    ''' m_Downloading, and sets m_ThreadDone when it ends so that StopDownloadData can return.
    ''' </summary>
    Private Sub ThreadingDownload()
        m_ThreadDone = False
        m_Downloading = True
        Try
            While m_Downloading
                TimerDownload()
                m_Cycles += 1
                System.Threading.Thread.Sleep(m_SleepInterval * 1000)
            End While
        Finally
            m_ThreadDone = True
        End Try
    End Sub

End Class
End Namespace
