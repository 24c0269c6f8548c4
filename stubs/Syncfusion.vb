' Stand-in for the Syncfusion Windows Forms controls, whose packages are not served: the
' button appearance the designer sets and a status bar panel that shows its text.
Namespace Syncfusion.Windows.Forms
    Public Enum ButtonAppearance
        Classic
        Flat
    End Enum
End Namespace

Namespace Syncfusion.Windows.Forms.Tools
    Public Enum HorzFlowAlign
        Left
        Center
        Right
    End Enum

    ''' <summary>A panel that draws its Text aligned by HAlign inside a border of BorderColor.</summary>
    Public Class StatusBarAdvPanel
        Inherits Control

        Private mHAlign As HorzFlowAlign = HorzFlowAlign.Left
        Private mBorderColor As Color = Color.Black
        Private mBorderStyle As BorderStyle = BorderStyle.None

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
        End Sub

        Public Property HAlign() As HorzFlowAlign
            Get
                Return mHAlign
            End Get
            Set(ByVal value As HorzFlowAlign)
                mHAlign = value
                Invalidate()
            End Set
        End Property

        Public Property BorderColor() As Color
            Get
                Return mBorderColor
            End Get
            Set(ByVal value As Color)
                mBorderColor = value
                Invalidate()
            End Set
        End Property

        Public Property BorderStyle() As BorderStyle
            Get
                Return mBorderStyle
            End Get
            Set(ByVal value As BorderStyle)
                mBorderStyle = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim lFlags As TextFormatFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine
            If mHAlign = HorzFlowAlign.Center Then lFlags = lFlags Or TextFormatFlags.HorizontalCenter
            If mHAlign = HorzFlowAlign.Right Then lFlags = lFlags Or TextFormatFlags.Right
            TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, ForeColor, lFlags)
            If mBorderStyle <> BorderStyle.None Then
                Using lPen As New Pen(mBorderColor)
                    e.Graphics.DrawRectangle(lPen, 0, 0, Width - 1, Height - 1)
                End Using
            End If
        End Sub
    End Class
End Namespace
