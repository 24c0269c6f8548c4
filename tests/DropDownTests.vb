Imports System.Text.RegularExpressions

Public Class DropDownTests
    ''' <summary>
    ''' Moves the caret to the end so the text is appended, then waits for the list with WaitFor
    ''' rather than checking once, so the list need not open inside Type itself.
    ''' </summary>
    Private Shared Sub DropAfter(ByVal f As EditorForm, ByVal iTyped As String)
        f.Editor.SelectionStart = f.Editor.TextLength
        f.Type(iTyped)
        Assert.True(WaitFor(Function() f.DropDown.Visible), "list dropped after " & iTyped)
    End Sub

    <Fact>
    Public Sub TypingAPrefixDropsTheListOfItsCategory()
        UI.Run(Sub()
                   Using f As New EditorForm("text ")
                       DropAfter(f, "<bi:")
                       Assert.Equal({"item", "param"}, f.ListTexts())
                       ' ORDER picks the longer of the prefixes ending in name=".
                       DropAfter(f, "param name=""")
                       Assert.Equal({"Choose a parameter and its value...", "ITEM_ID"}, f.ListTexts())
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ACallersDataSetFeedsTheList()
        UI.Run(Sub()
                   Dim lData As New dtsIS
                   lData.HEADMATCH.Rows.Add("##", "MINE", 1)
                   ' Every string column given holds "alpha", so the check holds whichever of them
                   ' the list displays.
                   lData.ISINSERTS.Rows.Add(1, "MINE", "alpha", "alpha", "alpha", "alpha")
                   Using f As New EditorForm("x ")
                       f.Editor.InitDTSIntellisense(lData)
                       DropAfter(f, "##")
                       Assert.Equal({"alpha"}, f.ListTexts())
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ARepeatedIdShowsFatal676AndTheEditorGoesOn()
        UI.Run(Sub()
                   Dim lFile As String = IO.Path.GetTempFileName()
                   ' Two ISINSERTS rows share ID 1, which the unique ID column rejects; the call
                   ' must show exactly one message, and the editor must still take typing
                   ' afterwards.
                   IO.File.WriteAllText(lFile, "<dtsIS><HEADMATCH><PREFIX>##</PREFIX><CAT>A</CAT><ORDER>1</ORDER></HEADMATCH>" &
                       "<ISINSERTS><ID>1</ID><CAT>A</CAT><FILTERSTRING>a</FILTERSTRING><DISPLAYTEXT>a</DISPLAYTEXT></ISINSERTS>" &
                       "<ISINSERTS><ID>1</ID><CAT>A</CAT><FILTERSTRING>b</FILTERSTRING><DISPLAYTEXT>b</DISPLAYTEXT></ISINSERTS></dtsIS>")
                   Using f As New EditorForm("x ")
                       Assert.Equal({"Fatal 676"}, MessageBoxesOf(Sub() f.Editor.InitDTSIntellisense(, lFile)))
                       ' Position 2 is just after "x ", so the expected "x ok" shows the typing
                       ' lands at the caret.
                       f.Editor.SelectionStart = 2
                       f.Type("ok")
                       Assert.Equal("x ok", f.Editor.Text)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub TypingOnNarrowsTheListByFilterString()
        UI.Run(Sub()
                   Using f As New EditorForm("<html ")
                       DropAfter(f, "style=""")
                       Assert.Equal({"background-color", "border-width"}, f.ListTexts())
                       f.Type("bo")
                       Assert.Equal({"border-width"}, f.ListTexts())
                       ' Wildcards and brackets match nothing and a quote is taken literally.
                       f.Type("*")
                       Assert.Empty(f.ListTexts())
                       Assert.False(f.DropDown.Visible)
                       ' Each case resets the text and caret and reopens the list with Ctrl+Space,
                       ' since the * above left it closed.
                       For Each lTyped As String In {"b'", "%", "["}
                           f.Editor.Text = "<html style="""
                           f.Editor.SelectionStart = f.Editor.TextLength
                           f.Keys.SimulKeyPress(Keys.Control Or Keys.Space)
                           f.Type(lTyped)
                           Assert.Empty(f.ListTexts())
                       Next
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ArrowsAndPagesMoveTheSelection()
        UI.Run(Sub()
                   Using f As New EditorForm("")
                       DropAfter(f, "<bi:")
                       ' The first Down selects row 0, so the list opens without row 0 selected.
                       f.Keys.SimulKeyPress(Keys.Down)
                       Assert.Equal(0, f.DropDown.SelectedIndex)
                       f.Keys.SimulKeyPress(Keys.Down)
                       Assert.Equal(1, f.DropDown.SelectedIndex)
                       f.Keys.SimulKeyPress(Keys.Up)
                       Assert.Equal(0, f.DropDown.SelectedIndex)
                       ' Past the end Down wraps to the first row; Up stops there.
                       f.Keys.SimulKeyPress(Keys.PageDown)
                       Assert.Equal(0, f.DropDown.SelectedIndex)
                       f.Keys.SimulKeyPress(Keys.PageUp)
                       Assert.Equal(0, f.DropDown.SelectedIndex)
                       ' Navigating changes only the selection; none of these keys reaches the
                       ' text.
                       Assert.Equal("<bi:", f.Editor.Text)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub EachAcceptKeyInsertsTheChosenRow()
        UI.Run(Sub()
                   ' Keys.None stands for accepting with a mouse click on the row instead of a
                   ' key.
                   For Each lAccept As Keys In {Keys.Tab, Keys.Enter, Keys.Space, Keys.None}
                       Using f As New EditorForm("")
                           DropAfter(f, "value=""")
                           ' Two Downs select row 1, the row the click below also hits, so every
                           ' way of accepting must insert the same text.
                           f.Keys.SimulKeyPress(Keys.Down)
                           f.Keys.SimulKeyPress(Keys.Down)
                           If lAccept = Keys.None Then
                               ' Two clicks at a point 5 pixels inside the rectangle of row 1.
                               Invoke(f.DropDown, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 2, 5, f.DropDown.GetItemRectangle(1).Y + 5, 0))
                           Else
                               ' Raised as the control raises them: the accept key must not be typed too.
                               Dim lDown As New KeyEventArgs(lAccept)
                               Invoke(f.Editor, "OnKeyDown", lDown)
                               ' Tab, Enter and Space have key codes 9, 13 and 32, equal to their
                               ' characters, so ChrW gives the character the key would type.
                               Dim lPress As New KeyPressEventArgs(ChrW(lAccept))
                               ' WinForms raises no KeyPress once KeyDown sets SuppressKeyPress;
                               ' the test does the same.
                               If Not lDown.SuppressKeyPress Then Invoke(f.Editor, "OnKeyPress", lPress)
                               Assert.True(lDown.SuppressKeyPress OrElse lPress.Handled)
                           End If
                           ' The text ends in false with no tab, line break or space after it.
                           Assert.Equal("value=""false", f.Editor.Text)
                       End Using
                   Next
               End Sub)
    End Sub

    <Fact>
    Public Sub EscapeCollapsesTheListUntilTheCaretCrossesADelimiter()
        UI.Run(Sub()
                   Using f As New EditorForm("")
                       DropAfter(f, "value=""")
                       f.Keys.SimulKeyPress(Keys.Escape)
                       Assert.False(f.DropDown.Visible)
                       f.Type("t")
                       ' Waits 1800 ms so that a list opening after a delay would have had time to
                       ' show.
                       Pump(1800)
                       Assert.False(f.DropDown.Visible)
                       ' Back over the quote, the list opens again.
                       f.Editor.SelectionStart -= 1
                       Assert.True(WaitFor(Function() f.DropDown.Visible))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ControlSpaceReassessesAtOnceAndTheSwitchKeyTurnsIntellisenseOff()
        UI.Run(Sub()
                   Using f As New EditorForm("type=""")
                       f.Editor.SelectionStart = f.Editor.TextLength
                       ' Lets anything pending from loading pass first; the Visible check right
                       ' after Ctrl+Space has no wait, so Ctrl+Space must open the list by itself.
                       Pump(1800)
                       f.Keys.SimulKeyPress(Keys.Control Or Keys.Space)
                       Assert.True(f.DropDown.Visible)
                       Assert.Equal({"string", "number"}, f.ListTexts())
                       ' F2 both closes the list and keeps it shut on a new prefix; the second F2
                       ' lets it open again.
                       f.Keys.SimulKeyPress(Keys.F2)
                       Assert.False(f.DropDown.Visible)
                       f.Type(" type=""")
                       Pump(1800)
                       Assert.False(f.DropDown.Visible)
                       f.Keys.SimulKeyPress(Keys.F2)
                       f.Type(" type=""")
                       Assert.True(WaitFor(Function() f.DropDown.Visible))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ACaretPutIntoAWordAfterAPrefixOpensTheListEvenFarIntoTheText()
        UI.Run(Sub()
                   For Each lLead As String In {"a ", New String("x"c, 300) & " "}
                       Using f As New EditorForm(lLead & "<bi:param name=""xxx"" > b")
                           ' lLead.Length + 7 puts the caret after "<bi:par" inside "param", so
                           ' the list is narrowed by "par" to param alone; the 300-character lead
                           ' checks the same far from the start.
                           f.Editor.SelectionStart = lLead.Length + 7
                           Assert.True(WaitFor(Function() f.DropDown.Visible))
                           Assert.Equal({"param"}, f.ListTexts())
                       End Using
                   Next
               End Sub)
    End Sub
End Class
