''' <summary>
''' Drives an editor form through copy, cut, paste and delete, both by simulated key chords and by
''' the editor's Execute methods, and checks the text, the selection and the clipboard after each
''' step. The first test chains its steps on one form, so each step starts from the text and
''' clipboard the step before left behind. The second test checks which clipboard or drop formats a
''' paste accepts. It also checks that a refused paste or drop raises one message box, and that a
''' drop passes on only plain text.
''' </summary>
Public Class EditTests
    <Fact>
    Public Sub CutCopyPasteAndDeleteWorkByKeyAndByMenu()
        UI.Run(Sub()
                   Using f As New EditorForm("hello world")
                       f.Editor.Select(0, 5)
                       f.Keys.SimulKeyPress(Keys.Control Or Keys.C)
                       ' Over "hello world", the selection (0, 5) covers exactly "hello", so
                       ' Ctrl+C must put just those five characters on the clipboard.
                       Assert.Equal("hello", Clipboard.GetText())
                       ' Copied from the editor, the clipboard holds RTF, which Mono pastes with a
                       ' closing line feed.
                       f.Editor.Select(11, 0)
                       f.Keys.SimulKeyPress(Keys.Control Or Keys.V)
                       ' Caret 11 is the end of the 11-character text, so the paste appends, and
                       ' trimming the line feed lets the assert hold whether or not one was added.
                       Assert.Equal("hello worldhello", f.Editor.Text.TrimEnd(ChrW(10)))
                       f.Editor.Text = "hello world"
                       ' Selection (5, 6) spans " world" with its leading space, so the cut leaves
                       ' "hello" and the clipboard holds the space as well.
                       f.Editor.Select(5, 6)
                       f.Editor.ExecuteCut()
                       Assert.Equal("hello", f.Editor.Text)
                       Assert.Equal(" world", Clipboard.GetText())
                       ' Plain text set straight on the clipboard should paste unchanged, so at
                       ' caret 0 it gives "abhello".
                       Clipboard.SetText("ab")
                       f.Editor.Select(0, 0)
                       f.Editor.ExecutePaste()
                       Assert.Equal("abhello", f.Editor.Text)
                       ' Ctrl+A must select the whole of "abhello", which is seven characters.
                       f.Keys.SimulKeyPress(Keys.Control Or Keys.A)
                       Assert.Equal(7, f.Editor.SelectionLength)
                       f.Editor.ExecuteCopy()
                       Assert.Equal("abhello", Clipboard.GetText())
                       ' Selection (2, 4) covers "hell" in "abhello", so deleting it leaves "ab"
                       ' followed by "o".
                       f.Editor.Select(2, 4)
                       f.Editor.ExecuteDelete()
                       Assert.Equal("abo", f.Editor.Text)
                       f.Editor.Select(0, 0)
                       ' With an empty selection at 0, the Delete key removes the character after
                       ' the caret, the "a" of "abo".
                       f.Keys.SimulKeyPress(Keys.Delete)
                       Assert.Equal("bo", f.Editor.Text)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub PasteTakesPlainTextAndRefusesWhatItCannotTake()
        UI.Run(Sub()
                   Using f As New EditorForm("ab")
                       ' Offered HTML, RTF and Unicode text together, the paste is expected to
                       ' take only the plain "x" and insert it at caret 1, between "a" and "b".
                       Dim lData As New DataObject
                       lData.SetData(DataFormats.Html, "<b>x</b>")
                       lData.SetData(DataFormats.Rtf, "{\rtf1 {\b x}}")
                       lData.SetData(DataFormats.UnicodeText, "x")
                       Clipboard.SetDataObject(lData)
                       f.Editor.Select(1, 0)
                       f.Editor.ExecutePaste()
                       Assert.Equal("axb", f.Editor.Text)
                       Dim lHtml As New DataObject
                       lHtml.SetData(DataFormats.Html, "<b>y</b>")
                       Clipboard.SetDataObject(lHtml)
                       ' With HTML the only format, both a Ctrl+V paste and a drop onto the editor
                       ' must raise exactly one message box with this text, spelled as the editor
                       ' spells it.
                       Assert.Equal({"Unsuported Clipboard Data"}, MessageBoxesOf(Sub() f.Keys.SimulKeyPress(Keys.Control Or Keys.V)))
                       Assert.Equal({"Unsuported Clipboard Data"}, MessageBoxesOf(Sub() Invoke(f.Editor, "OnDragDrop", New DragEventArgs(lHtml, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))))
                       ' A drop is judged by its own data, handed on as plain text, and leaves the clipboard.
                       Dim lDropped As IDataObject = Nothing
                       ' The handler captures the data object the DragDrop event receives, so the
                       ' test can see what the editor hands on after judging the drop.
                       AddHandler f.Editor.DragDrop, Sub(s, e) lDropped = e.Data
                       Dim lRich As New DataObject
                       lRich.SetData(DataFormats.Rtf, "{\rtf1 {\b z}}")
                       lRich.SetData(DataFormats.UnicodeText, "z")
                       lRich.SetData(DataFormats.Html, "<b>z</b>")
                       Assert.Empty(MessageBoxesOf(Sub() Invoke(f.Editor, "OnDragDrop", New DragEventArgs(lRich, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))))
                       ' The handed-on data keeps the Unicode text and loses the RTF, so anything
                       ' downstream of the drop sees plain text only.
                       Assert.Equal("z", lDropped.GetData(DataFormats.UnicodeText))
                       Assert.False(lDropped.GetDataPresent(DataFormats.Rtf))
                       ' The clipboard still holds the earlier HTML-only object, which shows the
                       ' drop was judged without going through the clipboard.
                       Assert.True(Clipboard.GetDataObject().GetDataPresent(DataFormats.Html))
                       Clipboard.Clear()
                       ' After Clear there is nothing to paste, so the paste shows one message box
                       ' and "axb" stays unchanged.
                       Assert.Equal(1, MessageBoxesOf(Sub() f.Editor.ExecutePaste()).Count)
                       Assert.Equal("axb", f.Editor.Text)
                   End Using
               End Sub)
    End Sub
End Class
