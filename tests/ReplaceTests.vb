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
                       Invoke(f.Editor, "OnKeyDown", lKey)
                       Assert.True(lKey.SuppressKeyPress)
                       Dim lDialog As RTFFindReplace = FindTests.Dialog(f)
                       Assert.Equal("Replace String", lDialog.Text)
                       Assert.True(Shown(lDialog, "btnReplace"))
                       Assert.True(Shown(lDialog, "btnReplaceAll"))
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
                       Assert.Equal(7, f.Editor.SelectionStart)
                   End Using
               End Sub)
    End Sub

    <Theory>
    <InlineData("x", False, "yy", "a yy b yy", "Replaced 2 occurences")>
    <InlineData("(\w)x", True, "[$1]", "[a] [b]", "Replaced 2 occurences")>
    <InlineData("q", False, "yy", "ax bx", "No occurrences found")>
    Public Sub ReplaceAllReplacesEveryMatch(ByVal iSearch As String, ByVal iRegex As Boolean, ByVal iReplace As String, ByVal iExpected As String, ByVal iStatus As String)
        UI.Run(Sub()
                   Using f As New EditorForm(If(iRegex, "ax bx", If(iSearch = "q", "ax bx", "a x b x")))
                       Dim lDialog As RTFFindReplace = FindTests.OpenFind(f, iSearch, iRegex:=iRegex)
                       f.Keys.SimulKeyPress(Keys.Control Or Keys.H)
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
        Registry.CurrentUser.DeleteSubKeyTree("Software\BEXFINDREPLACE", False)
        UI.Run(Sub()
                   Using f As New EditorForm("abc")
                       Dim lDialog As RTFFindReplace = FindTests.OpenFind(f, "needle", iCase:=True)
                       f.Keys.SimulKeyPress(Keys.Control Or Keys.H)
                       FindTests.SetBox(lDialog, "txtReplace", "thread")
                       Click(lDialog, "btnClose")
                       Assert.False(lDialog.Visible)
                       f.Keys.SimulKeyPress(Keys.Control Or Keys.F)
                       Assert.Same(lDialog, FindTests.Dialog(f))
                       Assert.True(lDialog.Visible)
                       Assert.Equal("Find String", lDialog.Text)
                       Assert.Equal("needle", lDialog.Controls("txtSearch").Text)
                       lDialog.Close()
                       Assert.False(lDialog.Visible)
                   End Using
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
