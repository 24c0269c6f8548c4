''' <summary>
''' Checks Tab navigation in the editor. Inside a tag, each Tab moves the caret to the next
''' attribute value, and the keys helper reports which field format matched. Past the fields those
''' formats cover, Tab moves one character on. At the end of the text Tab wraps to the start, and
''' releasing Shift after Shift+Tab reopens the intellisense list.
''' </summary>
Public Class TabTests
    ''' <summary>
    ''' Fourteen attributes each hold their own number, so the expected caret for any field can be
    ''' found by searching for its ="n".
    ''' </summary>
    Private Const cTag As String = "<t a=""1"" b=""2"" c=""3"" d=""4"" e=""5"" f=""6"" g=""7"" h=""8"" i=""9"" j=""10"" k=""11"" l=""12"" m=""13"" n=""14"">"

    <Fact>
    Public Sub TabWalksTheFieldsOfATagByEachFieldFormat()
        UI.Run(Sub()
                   Using f As New EditorForm("x " & cTag & " y")
                       f.Editor.SelectionStart = 3
                       For lField As Integer = 0 To 12
                           f.Keys.SimulKeyPress(Keys.Tab)
                           ' Adding 2 skips '="' to reach the value: for field 0, '="1"' starts at
                           ' 6 in "x <t a=..." and the caret lands on the "1" at 8.
                           Dim lValue As Integer = f.Editor.Text.IndexOf("=""" & (lField + 1) & """") + 2
                           Assert.Equal(lValue, f.Editor.SelectionStart)
                           ' Field n must be matched by format n, so formats 0 to 12 are each used
                           ' once.
                           Assert.StartsWith("RE#=" & lField & ";", f.Keys.GetLastTabActionDetailString())
                       Next
                       ' Past the fields the classes cover, Tab moves one character on.
                       f.Keys.SimulKeyPress(Keys.Tab)
                       ' Thirteen Tabs reached the value "13"; the next one only steps one
                       ' character, from the "1" to the "3".
                       Assert.Equal(f.Editor.Text.IndexOf("=""13""") + 3, f.Editor.SelectionStart)
                       Assert.Equal("Inc by one", f.Keys.GetLastTabActionDetailString())
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub TabAtTheEndWrapsToTheStart()
        UI.Run(Sub()
                   Using f As New EditorForm("<bi:item name=""x"" >")
                       f.Editor.SelectionStart = f.Editor.TextLength
                       f.Keys.SimulKeyPress(Keys.Tab)
                       ' From the end, Tab wraps to the first value, the "x" at 15 between the
                       ' name's quotes.
                       Assert.Equal(15, f.Editor.SelectionStart)
                       f.Editor.Text = "plain"
                       f.Editor.SelectionStart = 5
                       f.Keys.SimulKeyPress(Keys.Tab)
                       ' "plain" has no field, so the wrap from its end lands at 1.
                       Assert.Equal(1, f.Editor.SelectionStart)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ReleasingShiftAfterShiftTabReopensIntellisense()
        UI.Run(Sub()
                   Using f As New EditorForm("<bi:param name=""xxx"" >")
                       Dim lAt As Drawing.Point = f.Editor.PointToScreen(f.Editor.GetPositionFromCharIndex(2))
                       ' A real mouse click places the caret near index 2, and the list must stay
                       ' closed after the wait.
                       Xdotool("mousemove", lAt.X, lAt.Y + 5, "click", 1)
                       Pump(1700)
                       Assert.False(f.DropDown.Visible)
                       Xdotool("keydown", "shift", "key", "Tab")
                       ' Shift+Tab moves the caret to the value start at 16, the length of
                       ' '<bi:param name="'.
                       Assert.Equal(16, f.Editor.SelectionStart)
                       Pump(1700)
                       Assert.False(f.DropDown.Visible)
                       Xdotool("keyup", "shift")
                       ' Only releasing Shift opens the list, which stays closed for the whole
                       ' time Shift is held.
                       Assert.True(WaitFor(Function() f.DropDown.Visible))
                   End Using
               End Sub)
    End Sub
End Class
