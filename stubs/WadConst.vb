' Stand-in for the outside library com.sap.bi.et.wad.wadconst: texts with placeholders and
' the editor's keyboard shortcuts.
Namespace com.sap.bi.et.wad.wadconst
    Public Class WADR3Text
        ''' <summary>The text pool holds no texts here: the default with &amp;1, &amp;2… filled.</summary>
        Public Shared Function WADText(ByVal iKey As String, ByVal iDefault As String, ByVal ParamArray iValues() As String) As String
            Dim lText As String = iDefault
            For i As Integer = iValues.Length To 1 Step -1
                lText = lText.Replace("&" & i.ToString, iValues(i - 1))
            Next
            Return lText
        End Function
    End Class

    Public Class GlobalConst
        ''' <summary>A key with its modifiers; modifiers in IgnoredModifiers may be held or not.</summary>
        Public Class KeyShortCut
            Public ReadOnly theKey As Keys
            Private ReadOnly mIgnoredModifiers As Keys

            Public Sub New(ByVal iKey As Keys, Optional ByVal iIgnoredModifiers As Keys = Keys.None)
                theKey = iKey
                mIgnoredModifiers = iIgnoredModifiers
            End Sub

            Public Function isKey(ByVal e As KeyEventArgs) As Boolean
                Return (e.KeyData And Not mIgnoredModifiers) = theKey
            End Function
        End Class

        Public Class KeyShortCuts
            Public Shared ReadOnly cCut As New KeyShortCut(Keys.Control Or Keys.X)
            Public Shared ReadOnly cCopy As New KeyShortCut(Keys.Control Or Keys.C)
            Public Shared ReadOnly cPaste As New KeyShortCut(Keys.Control Or Keys.V)
            Public Shared ReadOnly cDelete As New KeyShortCut(Keys.Delete)
            Public Shared ReadOnly cSelectAll As New KeyShortCut(Keys.Control Or Keys.A)
            Public Shared ReadOnly cControlSpace As New KeyShortCut(Keys.Control Or Keys.Space)
            Public Shared ReadOnly cOpenSearch As New KeyShortCut(Keys.Control Or Keys.F)
            Public Shared ReadOnly cOpenReplace As New KeyShortCut(Keys.Control Or Keys.H)
            Public Shared ReadOnly cFindNext As New KeyShortCut(Keys.F3)
            Public Shared ReadOnly cFindPrevious As New KeyShortCut(Keys.Shift Or Keys.F3)
            Public Shared ReadOnly cDown As New KeyShortCut(Keys.Down)
            Public Shared ReadOnly cUp As New KeyShortCut(Keys.Up)
            Public Shared ReadOnly cPageDown As New KeyShortCut(Keys.PageDown)
            Public Shared ReadOnly cPageUp As New KeyShortCut(Keys.PageUp)
            Public Shared ReadOnly cTab As New KeyShortCut(Keys.Tab, Keys.Shift)
            Public Shared ReadOnly cSpace As New KeyShortCut(Keys.Space)
            Public Shared ReadOnly cReturn As New KeyShortCut(Keys.Enter)
            Public Shared ReadOnly cEscape As New KeyShortCut(Keys.Escape)
            Public Shared ReadOnly cSwitchIntellisenceState As New KeyShortCut(Keys.F2)
        End Class
    End Class
End Namespace
