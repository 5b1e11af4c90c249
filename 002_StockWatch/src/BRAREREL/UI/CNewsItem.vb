' Holds one news entry as four plain strings. CNewsView builds one per AddNews call, measures and
' draws it, and passes it back through OnNewsItemClicked; values are stored as given, with no
' checks or conversion.
Option Strict On
Option Explicit On 

Namespace BRAREREL.UI
Public Class CNewsItem
    Private m_title As String
    Private m_date As String
    Private m_link As String
    Private m_description As String

    Public Property Title() As String
        Get
            Return m_title
        End Get
        Set(ByVal Value As String)
            m_title = Value
        End Set
    End Property

    Public Property NewsDate() As String
        Get
            Return m_date
        End Get
        Set(ByVal Value As String)
            m_date = Value
        End Set
    End Property

    Public Property Link() As String
        Get
            Return m_link
        End Get
        Set(ByVal Value As String)
            m_link = Value
        End Set
    End Property

    ''' <summary>
    ''' CNewsView reads Description.Length, so leaving it Nothing makes measuring fail.
    ''' </summary>
    Public Property Description() As String
        Get
            Return m_description
        End Get
        Set(ByVal Value As String)
            m_description = Value
        End Set
    End Property
End Class

End Namespace
