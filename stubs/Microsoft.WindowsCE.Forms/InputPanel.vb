' Stand-in for Microsoft.WindowsCE.Forms.InputPanel, the Pocket PC's on-screen keyboard (soft input
' panel). Not the device library: a plain component so that StockWatch's forms run on a desktop.
' It keeps the Enabled state and reports the screen area left free by a keyboard band.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace Microsoft.WindowsCE.Forms
''' <summary>
''' The on-screen keyboard; no keyboard is shown, only its state and the area it would leave free.
''' </summary>
Public Class InputPanel
    Inherits Component

    ''' <summary>Height of the band the keyboard takes at the bottom of the screen.</summary>
    Private Const KeyboardHeight As Integer = 80
    Private m_enabled As Boolean

    Public Event EnabledChanged As EventHandler

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' True while the keyboard is up; a change raises EnabledChanged.
    ''' </summary>
    Public Property Enabled() As Boolean
        Get
            Return m_enabled
        End Get
        Set(ByVal Value As Boolean)
            If m_enabled = Value Then Return
            m_enabled = Value
            RaiseEvent EnabledChanged(Me, EventArgs.Empty)
        End Set
    End Property

    ''' <summary>
    ''' The screen's working area, less the keyboard band while the keyboard is up.
    ''' </summary>
    Public ReadOnly Property VisibleDesktop() As Rectangle
        Get
            Dim area As Rectangle = Screen.PrimaryScreen.WorkingArea
            If m_enabled Then area.Height -= KeyboardHeight
            Return area
        End Get
    End Property
End Class
End Namespace
