''' <summary>
''' Exercises the find dialog that the editor form owns. Helpers reach its controls by name, set its
''' search options and read the first status-bar panel, where the dialog reports positions and
''' errors. The tests drive Find Next by button, F3 and Shift+F3, check how the case, whole-word and
''' regex options change the first match, and check the messages for empty or invalid patterns. The
''' dialog is looked up among the form's owned forms, so Ctrl+F, Ctrl+H or F3 must have opened it
''' before Dialog is called.
''' </summary>
Public Class FindTests
    Friend Shared Function Dialog(ByVal f As EditorForm) As RTFFindReplace
        ' Single throws when the form owns no find dialog or more than one, so each lookup also
        ' asserts that exactly one exists.
        Return f.OwnedForms.OfType(Of RTFFindReplace)().Single()
    End Function

    Friend Shared Function Status(ByVal iDialog As RTFFindReplace) As String
        Return CType(iDialog.Controls("stbFindReplacex"), StatusBar).Panels(0).Text
    End Function

    Friend Shared Sub SetBox(ByVal iDialog As RTFFindReplace, ByVal iName As String, ByVal iValue As Object)
        Dim lControl As Control = iDialog.Controls(iName)
        ' Check boxes take the value as a Boolean; every other named control receives it as its
        ' text.
        If TypeOf lControl Is CheckBox Then CType(lControl, CheckBox).Checked = CBool(iValue) Else lControl.Text = CStr(iValue)
    End Sub

    ''' <summary>Opens the find dialog with Ctrl+F and sets its search options.</summary>
    Friend Shared Function OpenFind(ByVal f As EditorForm, ByVal iSearch As String, Optional ByVal iCase As Boolean = False, Optional ByVal iWord As Boolean = False, Optional ByVal iRegex As Boolean = False) As RTFFindReplace
        f.Keys.SimulKeyPress(Keys.Control Or Keys.F)
        Dim lDialog As RTFFindReplace = Dialog(f)
        SetBox(lDialog, "chkREGEX", iRegex)
        SetBox(lDialog, "chkMatchcase", iCase)
        SetBox(lDialog, "chkWordOnly", iWord)
        SetBox(lDialog, "txtSearch", iSearch)
        Return lDialog
    End Function

    <Fact>
    Public Sub FindNextSelectsEachMatchAndShowsItsPosition()
        UI.Run(Sub()
                   Using f As New EditorForm("one two" & vbLf & "a two")
                       Dim lDialog As RTFFindReplace = OpenFind(f, "two")
                       Assert.True(lDialog.Visible)
                       Assert.Equal("Find String", lDialog.Text)
                       ' Over "one two", LF, "a two", the first "two" starts at index 4 and is 3
                       ' long; the status gives one-based line and position, so index 4 reads
                       ' Pos:5.
                       CType(lDialog.Controls("btnFind"), Button).PerformClick()
                       Assert.Equal(4, f.Editor.SelectionStart)
                       Assert.Equal(3, f.Editor.SelectionLength)
                       Assert.Equal("Line:1 Pos:5", Status(lDialog))
                       f.Keys.SimulKeyPress(Keys.F3)
                       Assert.Equal(10, f.Editor.SelectionStart)
                       Assert.Equal("Line:2 Pos:3", Status(lDialog))
                       ' Shift+F3 searches backward from the current match and lands on the
                       ' previous one, at 4.
                       f.Keys.SimulKeyPress(Keys.Shift Or Keys.F3)
                       Assert.Equal(4, f.Editor.SelectionStart)
                       ' The end reached, the next search wraps to the start.
                       f.Keys.SimulKeyPress(Keys.F3)
                       ' From the match at 4, the first F3 reaches 10 and the second finds nothing
                       ' beyond it; the status then reports the end before the third F3 wraps back
                       ' to 4.
                       f.Keys.SimulKeyPress(Keys.F3)
                       Assert.Equal("No more occurrences found", Status(lDialog))
                       f.Keys.SimulKeyPress(Keys.F3)
                       Assert.Equal(4, f.Editor.SelectionStart)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub F3BeforeAnyDialogOpensItAndAHiddenDialogReportsTheEndInAMessageBox()
        UI.Run(Sub()
                   Using f As New EditorForm("abc")
                       ' F3 with no dialog yet open makes and shows one instead of searching.
                       f.Keys.SimulKeyPress(Keys.F3)
                       Dim lDialog As RTFFindReplace = Dialog(f)
                       Assert.True(lDialog.Visible)
                       SetBox(lDialog, "txtSearch", "zzz")
                       ' Once the dialog is hidden, a failed F3 search reports the end in a
                       ' message box, because the hidden status bar cannot show it.
                       lDialog.Close()
                       Assert.False(lDialog.Visible)
                       Assert.Equal({"No more occurrences found"}, MessageBoxesOf(Sub() f.Keys.SimulKeyPress(Keys.F3)))
                   End Using
               End Sub)
    End Sub

    ''' <summary>
    ''' In "one twos two Two", the occurrences start at 4 ("twos"), 9 and 13. With neither case nor
    ''' word set, "Two" matches "twos" at 4. With case set it only matches at 13. With word set,
    ''' "two" skips "twos" and matches at 9. With both set the match is 13. The regex t[a-z]o first
    ''' matches at 4.
    ''' </summary>
    <Theory>
    <InlineData("Two", False, False, False, 4)>
    <InlineData("Two", True, False, False, 13)>
    <InlineData("two", False, True, False, 9)>
    <InlineData("Two", True, True, False, 13)>
    <InlineData("t[a-z]o", False, False, True, 4)>
    Public Sub TheOptionsChangeWhatMatches(ByVal iSearch As String, ByVal iCase As Boolean, ByVal iWord As Boolean, ByVal iRegex As Boolean, ByVal iFound As Integer)
        UI.Run(Sub()
                   Using f As New EditorForm("one twos two Two")
                       OpenFind(f, iSearch, iCase, iWord, iRegex)
                       ' F3 searches from the caret at the start of the text using the options set
                       ' in the dialog, so the first match under those options is selected.
                       f.Keys.SimulKeyPress(Keys.F3)
                       Assert.Equal(iFound, f.Editor.SelectionStart)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub BackwardRegexSearchFindsTheMatchBeforeTheCaret()
        UI.Run(Sub()
                   Using f As New EditorForm("ab1 ab2 ab3")
                       Dim lDialog As RTFFindReplace = OpenFind(f, "ab\d", iRegex:=True)
                       ' The direction radio button sits inside its group box, so it must be
                       ' looked up through the group's own Controls.
                       CType(lDialog.Controls("grpDirection").Controls("rbnUp"), RadioButton).Checked = True
                       ' In "ab1 ab2 ab3" the matches start at 0, 4 and 8; searching upward from
                       ' caret 8 finds the match before it, at 4, and F3 keeps going upward to 0.
                       f.Editor.SelectionStart = 8
                       CType(lDialog.Controls("btnFind"), Button).PerformClick()
                       Assert.Equal(4, f.Editor.SelectionStart)
                       f.Keys.SimulKeyPress(Keys.F3)
                       Assert.Equal(0, f.Editor.SelectionStart)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub AnEmptyOrBadPatternShowsItsMessage()
        UI.Run(Sub()
                   Using f As New EditorForm("abc")
                       Dim lDialog As RTFFindReplace = OpenFind(f, "")
                       ' An empty search string is refused, and the dialog's status bar says why.
                       Assert.Equal("Search String must contain at least one character", Status(lDialog))
                       ' "a(" leaves a group unclosed, so the regex fails to compile and the
                       ' status shows the compiler's message after this prefix.
                       OpenFind(f, "a(", iRegex:=True)
                       Assert.StartsWith("RegEx Compilation Error:", Status(lDialog))
                       f.Keys.SimulKeyPress(Keys.F3)
                       ' With the pattern failing to compile, F3 selects nothing.
                       Assert.Equal(0, f.Editor.SelectionLength)
                       ' Replace All with no pattern leaves the editor's checks on.
                       OpenFind(f, "")
                       ' Ctrl+H switches the same owned dialog to its replace layout, so lDialog
                       ' still holds its Replace All button.
                       f.Keys.SimulKeyPress(Keys.Control Or Keys.H)
                       CType(lDialog.Controls("btnReplaceAll"), Button).PerformClick()
                       Assert.False(f.Editor.ChecksOff)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub AFinderOrDialogWithoutASearchStringYetCanBeUsed()
        UI.Run(Sub()
                   Using f As New EditorForm("ab ab")
                       ' A finder built straight on the editor has no search string, so F3 in
                       ' Replace mode must leave the caret at 3 without failing.
                       Dim lFinder As New RTFFinder(f.Editor)
                       lFinder.Mode = RTFFinder.EnumFinderMode.Replace
                       f.Editor.SelectionStart = 3
                       lFinder.F3(True)
                       Assert.Equal(3, f.Editor.SelectionStart)
                       ' A dialog made without any editor still opens with the find title.
                       Using lDialog As New RTFFindReplace()
                           Assert.Equal("Find String", lDialog.Text)
                       End Using
                   End Using
               End Sub)
    End Sub
End Class
