Imports System.Text.RegularExpressions

Public Class InsertTests
    ''' <summary>Puts the caret at iCaret, asks for the list there, picks row iRow and accepts it.</summary>
    Private Shared Sub Pick(ByVal f As EditorForm, ByVal iCaret As Integer, ByVal iRow As Integer)
        ' Pump gives the editor time after the caret moves, before Ctrl+Space asks for the list at
        ' that place.
        f.Editor.SelectionStart = iCaret
        Pump(1700)
        f.Keys.SimulKeyPress(Keys.Control Or Keys.Space)
        Assert.True(f.DropDown.Visible)
        ' Down is pressed iRow + 1 times, so row 0 takes one press.
        For i As Integer = 0 To iRow
            f.Keys.SimulKeyPress(Keys.Down)
        Next
        f.Keys.SimulKeyPress(Keys.Enter)
    End Sub

    ''' <summary>
    ''' Caret 9 is the end of 'a value="', and the pick inserts "true", leaving the caret after it
    ''' at 13. After "&lt;bi:" the inserted tag leaves the caret between the empty quotes at 15.
    ''' Caret 13 sits in "border-width", which becomes "background-color" with the caret after its
    ''' colon at 30. "param" becomes "item", with the caret at 8 after it. "@@" at 2 is replaced by
    ''' the 15-character tag opening up to the quotes, so the caret ends at 2 + 15 = 17.
    ''' </summary>
    <Theory>
    <InlineData("a value=""", 9, 0, "a value=""true", 13)>
    <InlineData("<bi:", 4, 0, "<bi:item name="""" >", 15)>
    <InlineData("<html style=""border-width:10px;"">", 13, 0, "<html style=""background-color:10px;"">", 30)>
    <InlineData("<bi:param name=""x"" >", 4, 0, "<bi:item name=""x"" >", 8)>
    <InlineData("x @@", 4, 0, "x <bi:item name="""" >", 17)>
    Public Sub EachInsertPathLeavesTheCaretWhereTheRowSays(ByVal iText As String, ByVal iCaret As Integer, ByVal iRow As Integer, ByVal iExpected As String, ByVal iExpectedCaret As Integer)
        UI.Run(Sub()
                   Using f As New EditorForm(iText)
                       Pick(f, iCaret, iRow)
                       Assert.Equal(iExpected, f.Editor.Text)
                       Assert.Equal(iExpectedCaret, f.Editor.SelectionStart)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ValueHelpFillsTheInsertAndCancelOrNoValuesInsertNothing()
        ' The first request gets P1 and V1 with OK. The second gets Nothing with OK, because one
        ' answer is still queued. The third gets Nothing with Cancel, because the queue is then
        ' empty.
        Dim lAnswers As New Queue(Of String())({New String() {"P1", "V1"}, Nothing, Nothing})
        Dim lURNs As New List(Of String)
        Dim lHandler As WADRTFISEditor.ProvideExtendedValueHelpEventHandler =
            Sub(iRTF, iArgs)
                lURNs.Add(iArgs.URN)
                ' The accepting Enter's character comes while the host's dialog is open.
                Dim lPress As New KeyPressEventArgs(ChrW(13))
                Invoke(CType(iRTF, Control), "OnKeyPress", lPress)
                ' The editor must mark that stray Enter handled so it adds nothing to the text
                ' while the value help is being answered.
                Assert.True(lPress.Handled)
                iArgs.ResultValues = lAnswers.Dequeue()
                iArgs.Result = If(lAnswers.Count = 0, DialogResult.Cancel, DialogResult.OK)
            End Sub
        ' The event is shared by all editors, so the handler is removed in Finally to keep it from
        ' answering in other tests.
        AddHandler WADRTFISEditor.ProvideExtendedValueHelp, lHandler
        Try
            UI.Run(Sub()
                       Using f As New EditorForm("<bi:param name=""")
                           Pick(f, 16, 0)
                           ' Caret 16 is the end of '<bi:param name="'; the answer fills P1 into
                           ' the name and adds a value attribute holding V1.
                           Assert.Equal("<bi:param name=""P1"" value=""V1", f.Editor.Text)
                           f.Editor.Text = "<bi:param name="""
                           Pick(f, 16, 0)
                           Pick(f, 16, 0)
                           ' An OK with no values and a Cancel must both leave the text exactly as
                           ' it was.
                           Assert.Equal("<bi:param name=""", f.Editor.Text)
                       End Using
                   End Sub)
        Finally
            RemoveHandler WADRTFISEditor.ProvideExtendedValueHelp, lHandler
        End Try
        ' Each of the three picks raised the value-help event once, and all with the same URN.
        Assert.Equal({"biwad://param", "biwad://param", "biwad://param"}, lURNs)
    End Sub

    <Fact>
    Public Sub AValueHelpRowReplacesTheWordAtTheCaretWhateverItsCompletionHolds()
        Dim lHandler As WADRTFISEditor.ProvideExtendedValueHelpEventHandler =
            Sub(iRTF, iArgs)
                iArgs.ResultValues = {"a"}
                iArgs.Result = DialogResult.OK
            End Sub
        AddHandler WADRTFISEditor.ProvideExtendedValueHelp, lHandler
        Try
            UI.Run(Sub()
                       ' The intellisense tables are built in memory and handed to the editor in
                       ' place of the loaded ones, so the only list at "##" is this one row.
                       Dim lData As New dtsIS
                       lData.HEADMATCH.Rows.Add("##", "V", 1)
                       lData.ISINSERTS.Rows.Add(1, "V", "biwad://v", "pick", "biwad://v", "$1", "f($1", Nothing, "[a-z]+", "x")
                       Using f As New EditorForm("##old")
                           f.Editor.InitDTSIntellisense(lData)
                           Pick(f, 2, 0)
                           ' Caret 2 sits before "old"; the answer "a" fills the $1 in "f($1", and
                           ' the result replaces "old" to give "##f(a".
                           Assert.Equal("##f(a", f.Editor.Text)
                       End Using
                   End Sub)
        Finally
            RemoveHandler WADRTFISEditor.ProvideExtendedValueHelp, lHandler
        End Try
    End Sub

    <Fact>
    Public Sub RegexCompilationInfoNamesTheShippedClassOfEachHeadMatchRow()
        UI.Run(Sub()
                   Using f As New EditorForm()
                       Dim lName As String = Nothing
                       Dim lNamespace As String = Nothing
                       ' GenerateRCIArr fills lName and lNamespace through ByRef, and each entry's
                       ' name is lName followed by its index.
                       Dim lInfos As RegexCompilationInfo() = f.DropDown.GenerateRCIArr(lName, lNamespace)
                       Assert.Equal(11, lInfos.Length)
                       For i As Integer = 0 To lInfos.Length - 1
                           Assert.Equal(lName & i, lInfos(i).Name)
                           Dim lClass As Type = GetType(WADISDropDown).Assembly.GetType(lNamespace & "." & lInfos(i).Name)
                           ' Regex.ToString returns the pattern, so each compiled class in the
                           ' assembly must carry exactly the pattern its head-match row now
                           ' produces.
                           Assert.Equal(lInfos(i).Pattern, Activator.CreateInstance(lClass).ToString())
                       Next
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub DebugBoxesShowTheKeysAndTheListState()
        UI.Run(Sub()
                   Using f As New EditorForm()
                       ' Giving the editor these debug text boxes makes it write key events and
                       ' list state into them.
                       f.Editor.mdbgtxtEvents = New com.sap.bi.et.wad.ui.Forms.TextBox
                       f.Editor.mdbgtxtState = New com.sap.bi.et.wad.ui.Forms.TextBox
                       Invoke(f.Editor, "OnKeyPress", New KeyPressEventArgs("<"c))
                       Assert.Equal("KP <:1", f.Editor.mdbgtxtEvents.Text)
                       f.Keys.SimulKeyPress(Keys.Right)
                       ' Moving right first lets the typed "<bi:" start after the "<" sent above,
                       ' so the list opens for the tag category.
                       f.Type("<bi:")
                       Assert.True(WaitFor(Function() f.DropDown.Visible))
                       Assert.Contains("State=DROPPED", f.Editor.mdbgtxtState.Text)
                       Assert.Contains("CAT=BITAG", f.Editor.mdbgtxtState.Text)
                   End Using
               End Sub)
    End Sub
End Class
