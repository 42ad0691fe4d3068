' Extends a rich text box so that it records the raw key code of each key message in a public
' field before the base class handles it. It also stores a not-empty flag and a problem color,
' which this class holds but never acts on itself.
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Public Class TextEdit
    Inherits System.Windows.Forms.RichTextBox
    Public PreProcessKey As Integer
    ''' <summary>
    ''' Keeps the key of every key message, which the base class then processes, raising the key
    ''' events.
    ''' </summary>
    Protected Overrides Function ProcessKeyMessage(ByRef m As System.Windows.Forms.Message) As Boolean
        ' This is set before the base call, so key event handlers raised by the base already see
        ' the current value. For WM_CHAR messages, WParam carries a character code rather than a
        ' virtual-key code.
        PreProcessKey = m.WParam.ToInt32
        Return MyBase.ProcessKeyMessage(m)
    End Function

#Region "Not Empty Only"
    Private m_notEmptyOnly As Boolean = False
    Public Property notEmptyOnly() As Boolean
        Get
            Return Me.m_notEmptyOnly
        End Get
        Set(ByVal Value As Boolean)
            Me.m_notEmptyOnly = Value
        End Set
    End Property

    ''' <summary>
    ''' Color.Empty (IsEmpty is True) marks that no problem color has been assigned.
    ''' </summary>
    Private m_problemColor As Color = Color.Empty
    Public Property ProblemColor() As Color
        Get
            Return Me.m_problemColor
        End Get
        Set(ByVal Value As Color)
            Me.m_problemColor = Value
        End Set
    End Property
#End Region
End Class
