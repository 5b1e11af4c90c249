Imports System.Globalization

Namespace BRAREREL.utils
''' <summary>
''' Registration and trial check. The trial runs 30 days from the first start, whose date is kept
''' through CSettings. No activation key can be checked on this build, so Register refuses every
''' key and the copy stays unregistered.
''' </summary>
Public Class cReg
    Private Const TrialDays As Integer = 30
    Private Const FirstStartName As String = "FirstStart"
    Private m_Settings As New CSettings

    ''' <summary>
    ''' Stores today as the first start when no date is stored yet. True while the copy is
    ''' registered or trial days are left.
    ''' </summary>
    Public Function IsAccessGranted() As Boolean
        If m_Settings.GetValue(FirstStartName, Nothing) Is Nothing Then
            m_Settings.SetValue(FirstStartName, Date.Today.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
        End If
        Return IsRegistered() Or RestDays() > 0
    End Function

    Public Function IsRegistered() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Days left of the trial, between 0 and 30. A missing or unreadable first-start date leaves
    ''' none.
    ''' </summary>
    Public Function RestDays() As Integer
        Try
            Dim FirstStart As Date = Date.ParseExact(CStr(m_Settings.GetValue(FirstStartName, "")), "yyyy-MM-dd", CultureInfo.InvariantCulture)
            Return Math.Min(TrialDays, Math.Max(0, TrialDays - CInt((Date.Today - FirstStart).TotalDays)))
        Catch ex As FormatException
            Return 0
        End Try
    End Function

    Public Function RegisteredName() As String
        Return String.Empty
    End Function

    ''' <summary>
    ''' Always False: there is no key that this build can accept.
    ''' </summary>
    Public Function Register(ByVal Key As String, ByVal Email As String, ByVal Name As String) As Boolean
        Return False
    End Function
End Class
End Namespace
