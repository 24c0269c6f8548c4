Imports Microsoft.Win32

Public Class ReplaceTests
    Private Shared Function Shown(ByVal iDialog As RTFFindReplace, ByVal iName As String) As Boolean
        Return iDialog.Controls(iName).Visible
    End Function

    Private Shared Sub Click(ByVal iDialog As RTFFindReplace, ByVal iName As String)
        CType(iDialog.Controls(iName), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub ControlHFirstShowsTheReplaceLayout()
        UI.Run(Sub()
                   Using f As New EditorForm("abc")
                       Dim lKey As New KeyEventArgs(Keys.Control Or Keys.H)
                       ' Calling OnKeyDown directly lets the test read SuppressKeyPress, which the
                       ' editor sets so the chord types no "h".
                       Invoke(f.Editor, "OnKeyDown", lKey)
                       Assert.True(lKey.SuppressKeyPress)
                       Dim lDialog As RTFFindReplace = FindTests.Dialog(f)
                       Assert.Equal("Replace String", lDialog.Text)
                       Assert.True(Shown(lDialog, "btnReplace"))
                       Assert.True(Shown(lDialog, "btnReplaceAll"))
                       ' The replace layout hides the expand button, which belongs only to the
                       ' find layout.
                       Assert.False(Shown(lDialog, "btnReplaceExpand"))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub TheExpandButtonTurnsTheFindLayoutIntoTheRegexReplaceLayout()
        UI.Run(Sub()
                   Using f As New EditorForm("abc")
                       Dim lDialog As RTFFindReplace = FindTests.OpenFind(f, "b", iRegex:=True)
                       Assert.False(Shown(lDialog, "btnReplace"))
                       ' The expand button turns the open regex find layout into the replace
                       ' layout, and adds the option to use the regex in the replacement.
                       Click(lDialog, "btnReplaceExpand")
                       Assert.Equal("Replace Regular Expression", lDialog.Text)
                       Assert.True(Shown(lDialog, "btnReplace"))
                       Assert.True(Shown(lDialog, "chkREGExRepl"))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ReplaceReplacesTheFoundMatchAndFindsTheNext()
        UI.Run(Sub()
                   Using f As New EditorForm("a x b x")
                       Dim lDialog As RTFFindReplace = FindTests.OpenFind(f, "x")
                       f.Keys.SimulKeyPress(Keys.Control Or Keys.H)
                       FindTests.SetBox(lDialog, "txtReplace", "yy")
                       ' The first Replace only finds; the next replaces and finds on.
                       Click(lDialog, "btnReplace")
                       Assert.Equal("a x b x", f.Editor.Text)
                       Click(lDialog, "btnReplace")
                       Assert.Equal("a yy b x", f.Editor.Text)
                       ' The first x at 2 became "yy", one character longer, so the next x moved
                       ' from 6 to 7 and is now selected.
                       Assert.Equal(7, f.Editor.SelectionStart)
                   End Using
               End Sub)
    End Sub

    ''' <summary>
    ''' "(\w)x" with "[$1]" keeps the captured letter. Word-only skips the "xx" in "x xx x". "q*"
    ''' matches empty at 0, 1 and 2, so "ab" becomes "-a-b-". The status text is asserted as the
    ''' dialog spells it.
    ''' </summary>
    <Theory>
    <InlineData("a x b x", "x", False, False, "yy", "a yy b yy", "Replaced 2 occurences")>
    <InlineData("ax bx", "(\w)x", True, False, "[$1]", "[a] [b]", "Replaced 2 occurences")>
    <InlineData("ax bx", "q", False, False, "yy", "ax bx", "No occurrences found")>
    <InlineData("xx x", "x", False, False, "yy", "yyyy yy", "Replaced 3 occurences")>
    <InlineData("x xx x", "x", False, True, "y", "y xx y", "Replaced 2 occurences")>
    <InlineData("ab", "q*", True, False, "-", "-a-b-", "Replaced 3 occurences")>
    Public Sub ReplaceAllReplacesEveryMatch(ByVal iText As String, ByVal iSearch As String, ByVal iRegex As Boolean, ByVal iWord As Boolean, ByVal iReplace As String, ByVal iExpected As String, ByVal iStatus As String)
        UI.Run(Sub()
                   Using f As New EditorForm(iText)
                       Dim lDialog As RTFFindReplace = FindTests.OpenFind(f, iSearch, iWord:=iWord, iRegex:=iRegex)
                       f.Keys.SimulKeyPress(Keys.Control Or Keys.H)
                       ' The replacement is treated as a regex replacement only when this box is
                       ' checked, which lets "[$1]" expand to the captured letter.
                       FindTests.SetBox(lDialog, "chkREGExRepl", iRegex)
                       FindTests.SetBox(lDialog, "txtReplace", iReplace)
                       Click(lDialog, "btnReplaceAll")
                       Assert.Equal(iExpected, f.Editor.Text)
                       Assert.Equal(iStatus, FindTests.Status(lDialog))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub TheDialogKeepsItsValuesWhenHiddenAndForTheNextDialog()
        ' The stored settings key under the current user is removed so the test starts from no
        ' saved values; False keeps a missing key from throwing.
        Registry.CurrentUser.DeleteSubKeyTree("Software\BEXFINDREPLACE", False)
        UI.Run(Sub()
                   Using f As New EditorForm("abc")
                       Dim lDialog As RTFFindReplace = FindTests.OpenFind(f, "needle", iCase:=True)
                       f.Keys.SimulKeyPress(Keys.Control Or Keys.H)
                       FindTests.SetBox(lDialog, "txtReplace", "thread")
                       Click(lDialog, "btnClose")
                       Assert.False(lDialog.Visible)
                       f.Keys.SimulKeyPress(Keys.Control Or Keys.F)
                       ' Ctrl+F reuses the same hidden dialog, back in the find layout, with its
                       ' search text kept.
                       Assert.Same(lDialog, FindTests.Dialog(f))
                       Assert.True(lDialog.Visible)
                       Assert.Equal("Find String", lDialog.Text)
                       Assert.Equal("needle", lDialog.Controls("txtSearch").Text)
                       lDialog.Close()
                       Assert.False(lDialog.Visible)
                   End Using
                   ' The new form's dialog opens with the first dialog's search text, replacement
                   ' and case option, and with regex unchecked because it was never set.
                   Using f As New EditorForm("abc")
                       f.Keys.SimulKeyPress(Keys.Control Or Keys.H)
                       Dim lDialog As RTFFindReplace = FindTests.Dialog(f)
                       Assert.Equal("needle", lDialog.Controls("txtSearch").Text)
                       Assert.Equal("thread", lDialog.Controls("txtReplace").Text)
                       Assert.True(CType(lDialog.Controls("chkMatchcase"), CheckBox).Checked)
                       Assert.False(CType(lDialog.Controls("chkREGEX"), CheckBox).Checked)
                   End Using
               End Sub)
    End Sub
End Class
