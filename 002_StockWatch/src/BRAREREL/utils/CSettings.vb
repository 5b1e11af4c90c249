Imports System.IO
Imports System.Reflection

Namespace BRAREREL.utils
''' <summary>
''' Named values kept between runs as name=value lines in settings.txt, in the program's folder.
''' Every SetValue rewrites the whole file.
''' </summary>
Public Class CSettings
    Private m_Values As New Hashtable
    Private m_FileName As String

    Public Sub New()
        m_FileName = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "settings.txt")
        Try
            For Each Line As String In File.ReadAllLines(m_FileName)
                Dim i As Integer = Line.IndexOf("=")
                If i > 0 Then m_Values(Line.Substring(0, i)) = Line.Substring(i + 1)
            Next
        Catch ex As IOException
            ' No file yet: every value has its default.
        End Try
    End Sub

    ''' <summary>
    ''' Returns the stored text, or DefaultValue when the name was never set.
    ''' </summary>
    Public Function GetValue(ByVal Name As String, ByVal DefaultValue As Object) As Object
        If m_Values.ContainsKey(Name) Then Return m_Values(Name)
        Return DefaultValue
    End Function

    Public Sub SetValue(ByVal Name As String, ByVal Value As Object)
        m_Values(Name) = CStr(Value)
        Dim sw As New StreamWriter(m_FileName, False)
        Try
            For Each Key As String In m_Values.Keys
                sw.WriteLine(Key & "=" & CStr(m_Values(Key)))
            Next
        Finally
            sw.Close()
        End Try
    End Sub
End Class
End Namespace
