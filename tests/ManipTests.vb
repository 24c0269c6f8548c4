''' <summary>
''' Checks the editor's text-manipulation helper. Remove and Insert change the text at a given
''' position, and they shift the current selection so it keeps covering the same characters. Each
''' call that changes the text raises one TextManipulated event naming the operation, the start and
''' the length. A zero-length call changes nothing and raises no event.
''' </summary>
Public Class ManipTests
    ''' <summary>Edits "0123456789" with the selection at iSelStart, iSelLength.</summary>
    <Theory>
    <InlineData(0, 2, 5, 2, 0, 2)>
    <InlineData(8, 1, 2, 3, 5, 1)>
    <InlineData(1, 6, 2, 3, 1, 3)>
    <InlineData(3, 1, 2, 3, 2, 0)>
    <InlineData(1, 3, 3, 4, 1, 2)>
    <InlineData(3, 4, 2, 3, 2, 2)>
    Public Sub RemovePutsTheSelectionBackShifted(ByVal iSelStart As Integer, ByVal iSelLength As Integer, ByVal iStart As Integer, ByVal iLength As Integer, ByVal iNewStart As Integer, ByVal iNewLength As Integer)
        UI.Run(Sub()
                   Using f As New EditorForm("0123456789")
                       Dim lEvents As New List(Of WADRTFTextManip.WADRTFTextManipEventArgs)
                       AddHandler f.Editor.TextManip.TextManipulated, Sub(s, e) lEvents.Add(e)
                       f.Editor.Select(iSelStart, iSelLength)
                       ' With selection 3–7 and removal of 2–5, the remaining selected "56" moves
                       ' to start 2, length 2. A selection wholly inside the removed range
                       ' collapses to length 0 at the removal start, and one wholly after it moves
                       ' left by the removed length.
                       f.Editor.TextManip.Remove(iStart, iLength)
                       Assert.Equal("0123456789".Remove(iStart, iLength), f.Editor.Text)
                       Assert.Equal({iNewStart, iNewLength}, {f.Editor.SelectionStart, f.Editor.SelectionLength})
                       Dim lEvent As WADRTFTextManip.WADRTFTextManipEventArgs = lEvents.Single()
                       Assert.Equal(WADRTFTextManip.WADRTFTextManipEventArgs.ENUMTextManipOperationType.REMOVE, lEvent.Operation)
                       Assert.Equal({iStart, iLength}, {lEvent.StartPos, lEvent.Length})
                       ' Removing nothing must not raise a second event.
                       f.Editor.TextManip.Remove(0, 0)
                       Assert.Single(lEvents)
                   End Using
               End Sub)
    End Sub

    <Theory>
    <InlineData(0, 2, 5, 0, 2)>
    <InlineData(6, 1, 5, 9, 1)>
    <InlineData(4, 3, 5, 4, 6)>
    Public Sub InsertPutsTheSelectionBackShifted(ByVal iSelStart As Integer, ByVal iSelLength As Integer, ByVal iStart As Integer, ByVal iNewStart As Integer, ByVal iNewLength As Integer)
        UI.Run(Sub()
                   Using f As New EditorForm("0123456789")
                       Dim lEvents As New List(Of WADRTFTextManip.WADRTFTextManipEventArgs)
                       AddHandler f.Editor.TextManip.TextManipulated, Sub(s, e) lEvents.Add(e)
                       f.Editor.Select(iSelStart, iSelLength)
                       ' Inserting three characters at 5 leaves a selection before it alone and
                       ' moves one after it from 6 to 9. A selection spanning the insertion point,
                       ' 4 to 7, grows to length 6.
                       f.Editor.TextManip.Insert(iStart, "abc")
                       Assert.Equal("0123456789".Insert(iStart, "abc"), f.Editor.Text)
                       Assert.Equal({iNewStart, iNewLength}, {f.Editor.SelectionStart, f.Editor.SelectionLength})
                       Assert.Equal({iStart, 3}, {lEvents.Single().StartPos, lEvents.Single().Length})
                       Assert.Equal(WADRTFTextManip.WADRTFTextManipEventArgs.ENUMTextManipOperationType.INSERT, lEvents.Single().Operation)
                       ' Inserting an empty string must not raise a second event.
                       f.Editor.TextManip.Insert(0, "")
                       Assert.Single(lEvents)
                   End Using
               End Sub)
    End Sub
End Class
