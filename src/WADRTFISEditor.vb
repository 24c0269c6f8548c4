Imports com.sap.bi.et.common

Partial Public Class WADRTFISEditor

    ''' <summary>
    ''' Helper bound to this editor; the Delete key path removes text through it rather than through
    ''' the base control.
    ''' </summary>
    Public TextManip As WADRTFTextManip

    Public Sub New()
        InitializeComponent()
        ' With AcceptsTab on, Tab reaches KeyDown instead of moving focus, so TabforTabMovePressed
        ' can handle it.
        MyBase.AcceptsTab = True
        ' Gives the popup this editor; rtfeditor_parentchanged later places the popup on the same
        ' parent.
        txtIS.SetRTF(Me)
        TextManip = New WADRTFTextManip(Me)
        WADRTFTextPosPanel.RegisterTextBox(Me)
    End Sub

    ''' <summary>
    ''' Both arguments are optional and passed straight to the popup, which does all the work.
    ''' </summary>
    Public Sub InitDTSIntellisense(Optional ByVal iDTSIs As dtsIS = Nothing, Optional ByVal DTSIsSourceFileFN As String = Nothing)
        Me.txtIS.InitDTSIntellisense(iDTSIs, DTSIsSourceFileFN)
    End Sub

    Private mChecksOff As Boolean = False

    ''' <summary>
    ''' The setter raises ChecksOffChanged on every assignment, even when the value does not change,
    ''' and passes Nothing as the event args.
    ''' </summary>
    Public Property ChecksOff() As Boolean
        Get
            Return mChecksOff
        End Get
        Set(ByVal value As Boolean)
            mChecksOff = value

            RaiseEvent ChecksOffChanged(Me, Nothing)
        End Set
    End Property

    Friend Event ChecksOffChanged(ByVal Sender As Object, ByVal args As System.EventArgs)

    Public Delegate Sub ProvideExtendedValueHelpEventHandler(ByVal iRTF As Object, ByVal iArgs As WADISDropDown.ProvideExtendedValueHelpEventArgs)

    ''' <summary>
    ''' Shared, so one subscription receives requests from every editor instance; the sender is the
    ''' editor that relayed the request.
    ''' </summary>
    Public Shared Event ProvideExtendedValueHelp As ProvideExtendedValueHelpEventHandler

    ''' <summary>
    ''' Relays the popup's request through the shared event, with this editor as the sender in place
    ''' of the popup.
    ''' </summary>
    Private Sub OnProvideExtendedValueHelp(ByVal X As Object, ByVal iArgs As WADISDropDown.ProvideExtendedValueHelpEventArgs) Handles txtIS.ProvideExtendedValueHelp
        RaiseEvent ProvideExtendedValueHelp(Me, iArgs)
    End Sub


    ''' <summary>
    ''' Called at the start of each KeyDown; does nothing unless the debug state box mdbgtxtState
    ''' exists.
    ''' </summary>
    Private Sub ShowState()
        If mdbgtxtState IsNot Nothing Then
            txtIS.DebugText(mdbgtxtState)
        End If
    End Sub

    ''' <summary>
    ''' Counts only the KeyPress events that get past the filters below; it is shown only in the
    ''' debug events box.
    ''' </summary>
    Private mKPCnt As Integer = 0

    ''' <summary>
    ''' mAutocompletePopupKeyHandled is set by txtIS_KeyDown and read in rtfeditor_KeyDown to stop
    ''' further handling. mAutoPopUpWasUsed turns True once Up or Down moved the selection in the
    ''' popup, and VisibleChanged resets it; it gates PageUp, PageDown and Tab acceptance.
    ''' </summary>
    Private mAutocompletePopupKeyHandled As Boolean = False
    Private mAutoPopUpWasUsed As Boolean = False

    ''' <summary>
    ''' In the code shown, IntellisenseStateOff flips on the switch shortcut, and
    ''' IntellisenseStateOffOnce is set by Up or Down while the popup is hidden and by Shift+Tab.
    ''' </summary>
    Friend IntellisenseStateOff As Boolean = False
    Friend IntellisenseStateOffOnce As Boolean = False

    Friend Sub rtfeditor_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = vbTab Then
            e.Handled = True
            Exit Sub 'When confirming Intellisense by tab otherwise Not. Otherwise, confirming by Space does Visible=False, KeyEventArgs reaches RTF's KeyDown and gets dispatched to <Tab> handler
        End If
        ' An Enter or Space that accepts a row arrives here while the host's value help is still
        ' open, before KeyDown can suppress it.
        If txtIS.Visible AndAlso (e.KeyChar = vbCr OrElse e.KeyChar = " ") Then
            e.Handled = True
            Exit Sub
        End If
        ' Ctrl+Space is acted on in KeyDown; its character is swallowed here so no space is typed.
        If (e.KeyChar = " ") AndAlso ((Control.ModifierKeys And Keys.Control) = Keys.Control) Then
            e.Handled = True
            Exit Sub
        End If

        mKPCnt += 1

        If mdbgtxtEvents IsNot Nothing Then
            mdbgtxtEvents.Text &= "KP " & e.KeyChar & ":" & mKPCnt.ToString
        End If
    End Sub

    ''' <summary>
    ''' Menu commands build a KeyEventArgs from the shortcut key and run it through KeyDown, so menu
    ''' and keyboard share one path. If the popup is visible, it sees the key first.
    ''' </summary>
    Public Sub ExecuteCut()
        appl.Log.Push("ExecCut Via Menu")
        rtfeditor_KeyDown(Nothing, New KeyEventArgs(wadconst.GlobalConst.KeyShortCuts.cCut.theKey))
    End Sub

    Public Sub ExecuteCopy()
        appl.Log.Push("ExecCopy Via Menu")
        rtfeditor_KeyDown(Nothing, New KeyEventArgs(wadconst.GlobalConst.KeyShortCuts.cCopy.theKey))
    End Sub

    Public Sub ExecutePaste()
        appl.Log.Push("ExecPaste Via Menu")
        rtfeditor_KeyDown(Nothing, New KeyEventArgs(wadconst.GlobalConst.KeyShortCuts.cPaste.theKey))
    End Sub

    Public Sub ExecuteDelete()
        appl.Log.Push("ExecDelete Via Menu")
        rtfeditor_KeyDown(Nothing, New KeyEventArgs(wadconst.GlobalConst.KeyShortCuts.cDelete.theKey))
    End Sub


    ''' <summary>
    ''' Given a drop's data, checks that in place of the clipboard and hands the checked data back
    ''' through ioDropData, leaving the clipboard as it is.
    ''' </summary>
    Public Shared Function RectifyClipboardXMP(Optional ByRef ioDropData As IDataObject = Nothing) As Boolean
        Try
            ' A drop's data is checked when given; otherwise the clipboard's current data object
            ' is read.
            Dim lData As IDataObject = If(ioDropData, Clipboard.GetDataObject)

            If lData Is Nothing Then
                Message.Info(wadconst.WADR3Text.WADText("X57", "Empty Clipboard Data"), wadconst.WADR3Text.WADText("X58", "The data in clipboard is empty."))
                Return False
            End If

            Dim lText As String = Nothing
            Dim lType As String = Nothing

            ' RTF is kept only when no HTML is also present. For RTF+HTML+UnicodeText, lText is
            ' cleared and the UnicodeText is taken instead. For RTF alone, lType stays Rtf and
            ' lText holds the RTF string.
            If (lData.GetDataPresent(DataFormats.Rtf, False)) Then 'This branch not used in VS.NET
                lText = CStr(lData.GetData(DataFormats.Rtf, False))
                lType = DataFormats.Rtf

                If lData.GetDataPresent(DataFormats.Html, False) Then
                    lText = Nothing
                    lType = DataFormats.Html
                End If
            End If

            ' Fallback order is UnicodeText first, then Text; each step runs only if no text has
            ' been found yet.
            If lText Is Nothing Then
                If (lData.GetDataPresent(DataFormats.UnicodeText, False)) Then
                    lText = CStr(lData.GetData(DataFormats.UnicodeText, False))
                    lType = DataFormats.UnicodeText
                End If
            End If

            If lText Is Nothing Then
                If (lData.GetDataPresent(DataFormats.Text, False)) Then
                    lText = CStr(lData.GetData(DataFormats.Text, False))
                    lType = DataFormats.Text
                End If
            End If

            ' For a drop, plain text replaces ioDropData with a new object holding only
            ' UnicodeText, and RTF leaves ioDropData unchanged. For the clipboard, plain text
            ' replaces the clipboard with the bare string, dropping its other formats, and RTF
            ' puts the same data object back.
            If lText IsNot Nothing Then
                If ioDropData IsNot Nothing Then
                    If lType = DataFormats.UnicodeText Or lType = DataFormats.Text Then ioDropData = New DataObject(DataFormats.UnicodeText, lText)
                ElseIf lType = DataFormats.UnicodeText Or lType = DataFormats.Text Then
                    System.Windows.Forms.Clipboard.SetDataObject(lText)
                Else
                    System.Windows.Forms.Clipboard.SetDataObject(lData)
                End If

                Return True
            End If

            ' Reached when no RTF, UnicodeText or Text was found, or when RTF came with HTML but
            ' without plain text.
            Message.Info(wadconst.WADR3Text.WADText("X59", "Unsuported Clipboard Data"), wadconst.WADR3Text.WADText("X60", "The data type in clipboard is not suported in this editor. Suported types are: &1.", "'" & DataFormats.UnicodeText & "' '" & DataFormats.Text & "' '" & DataFormats.Rtf & "'"))
            Return False

        Catch e As Exception
            appl.Log.Trace.Exception(e)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Created together and only once, in FRCreate; FRSearch treats mFindReplace being Nothing as
    ''' "dialog not yet created".
    ''' </summary>
    Dim mFindReplace As RTFFindReplace
    Dim mFinder As RTFFinder

    ''' <summary>
    ''' Set by TabforTabMovePressed; KeyUp reads it to show the popup when Shift is released.
    ''' </summary>
    Private ShiftTabIsLast As Boolean = False


    ''' <summary>
    ''' Order matters: the popup gets first claim on the key, then Ctrl+Space, search, clipboard,
    ''' Delete, arrow navigation, and Tab, which exits before the Intellisense toggle is checked.
    ''' </summary>
    Friend Sub rtfeditor_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ShowState()

        mAutocompletePopupKeyHandled = False

        ' When the popup claims the key, the jump skips every shortcut below so the key is not
        ' acted on twice.
        If txtIS.Visible Then
            txtIS_KeyDown(sender, e)
            If mAutocompletePopupKeyHandled Then GoTo EXIT_SUB

            If wadconst.GlobalConst.KeyShortCuts.cControlSpace.isKey(e) Then
                e.Handled = True
                Exit Sub 'must not be handled as keypress!
            End If
        Else
            If wadconst.GlobalConst.KeyShortCuts.cControlSpace.isKey(e) Then
                ' With the popup hidden, Ctrl+Space asks the popup to reassess and possibly open
                ' at the caret.
                txtIS.State_ReAssess()
                e.Handled = True
                Exit Sub 'must not be handled as keypress!
            End If
        End If


        ' These are separate Ifs, not ElseIf, so a key matching several shortcuts triggers each of
        ' them.
        If wadconst.GlobalConst.KeyShortCuts.cOpenSearch.isKey(e) Then
            FROpenSearch()
        End If
        If wadconst.GlobalConst.KeyShortCuts.cOpenReplace.isKey(e) Then
            FROpenReplace()
            ' Ctrl+H also comes as a Backspace character, which must not reach the text.
            e.SuppressKeyPress = True
        End If
        If wadconst.GlobalConst.KeyShortCuts.cFindNext.isKey(e) Then
            FRSearch(False)
        End If
        If wadconst.GlobalConst.KeyShortCuts.cFindPrevious.isKey(e) Then
            FRSearch(True)
        End If
        If wadconst.GlobalConst.KeyShortCuts.cCopy.isKey(e) Then
            appl.Log.Push("$ Copy")
            MyBase.Copy()
            e.Handled = True
        End If
        ' The base Paste runs only after the check succeeds, but Handled is set either way so the
        ' control never pastes unchecked data itself.
        If wadconst.GlobalConst.KeyShortCuts.cPaste.isKey(e) Then
            appl.Log.Push("$ Paste")
            If RectifyClipboardXMP() Then

                MyBase.Paste()

            End If
            e.Handled = True
        End If

        If wadconst.GlobalConst.KeyShortCuts.cSelectAll.isKey(e) Then
            MyBase.SelectAll()
            e.Handled = True
        End If

        If wadconst.GlobalConst.KeyShortCuts.cCut.isKey(e) Then
            appl.Log.Push("$ Cut")
            MyBase.Cut()
            e.Handled = True
        End If

        ' With no selection, one character at the caret is removed only when the text extends past
        ' it. For length 5 and caret 3, 5 > 4, so index 3 is removed. With caret 4, 5 > 5 fails,
        ' Handled stays False, and the base control handles the key.
        If wadconst.GlobalConst.KeyShortCuts.cDelete.isKey(e) Then
            appl.Log.Push("GotDelete Delete Keypresss (1)") 'This happens on all delete key strokes even if nothing can be deleted
            If Me.SelectionLength > 0 Then
                appl.Log.Push("$ Delete")

                TextManip.Remove(MyBase.SelectionStart, Me.SelectionLength)
                e.Handled = True
            Else
                appl.Log.Push("GotDelete A Char (2)")
                If MyBase.SelectionStart >= 0 AndAlso MyBase.Text.Length > (MyBase.SelectionStart + 1) Then
                    TextManip.Remove(MyBase.SelectionStart, 1)
                    appl.Log.Push("GotDelete Have deleted char (3)")
                    e.Handled = True
                End If
            End If

        End If

        'Detect navigation usage. 
        'Represses Intellisense appearance after _next_ one time SelectationChanged
        If Not txtIS.Visible Then
            ' Moving the caret by Up or Down suppresses the popup for the next selection change
            ' only.
            If wadconst.GlobalConst.KeyShortCuts.cDown.isKey(e) Then
                IntellisenseStateOffOnce = True
            End If
            If wadconst.GlobalConst.KeyShortCuts.cUp.isKey(e) Then
                IntellisenseStateOffOnce = True
            End If
        End If

        ' Exits here, so a Tab never reaches the Intellisense toggle below.
        If wadconst.GlobalConst.KeyShortCuts.cTab.isKey(e) Then
            TabforTabMovePressed(e)
            Exit Sub
        End If


        ' An open popup is closed first, so the toggle never leaves it showing.
        If wadconst.GlobalConst.KeyShortCuts.cSwitchIntellisenceState.isKey(e) Then
            If txtIS.Visible Then
                txtIS.Escape()
            End If
            IntellisenseStateOff = Not IntellisenseStateOff
        End If

EXIT_SUB:

    End Sub

    ''' <summary>
    ''' Shift+Tab records ShiftTabIsLast so KeyUp can show the popup when Shift is released. A plain
    ''' Tab clears the flag.
    ''' </summary>
    Private Sub TabforTabMovePressed(ByVal e As System.Windows.Forms.KeyEventArgs)
        e.Handled = True

        'IntellisenseStateOffOnce : that means, the next SelectionChanged does not show Intellisense, only once
        If (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
            IntellisenseStateOffOnce = True
            ShiftTabIsLast = True
        Else
            ShiftTabIsLast = False
        End If

        ' The tabber is pointed at this editor before each move, so with several editors it always
        ' acts on the one that got the key.
        WADTextTabber.RTF = Me
        WADTextTabber.NextTab()

        e.Handled = True
    End Sub

    Private Sub rtfeditor_parentchanged(ByVal iobj As Object, ByVal iArgs As EventArgs) Handles Me.ParentChanged
        If Me.Parent Is Nothing Then Exit Sub

        ' The popup must live on the editor's parent to appear beside it. Giving it the editor's
        ' child index moves the editor back one place, so the popup is drawn in front.
        Me.Parent.Controls.Add(Me.txtIS)
        Parent.Controls.SetChildIndex(Me.txtIS, Parent.Controls.GetChildIndex(Me))

    End Sub

    ''' <summary>
    ''' Only the first call creates the finder and dialog. Later calls just change the mode and show
    ''' the dialog if it is hidden.
    ''' </summary>
    Private Sub FRCreate(ByVal iMode As RTFFinder.EnumFinderMode)
        If mFinder Is Nothing Then
            mFinder = New RTFFinder(Me)
            mFindReplace = New RTFFindReplace(mFinder)

            ' Owned by the editor's form, so the dialog stays above that form.
            Me.FindForm.AddOwnedForm(mFindReplace)

            ' X is the form's left plus this editor's Left and Width plus 30. For example, 100
            ' + 16 + 256 + 30 = 402. Y is the form's top plus the editor's Top.
            mFindReplace.SetDesktopLocation(Me.FindForm.Left + Me.Width + Me.Left + 30, Me.FindForm.Top + Me.Top)
        End If

        mFinder.Mode = iMode

        If Not mFindReplace.Visible Then
            mFindReplace.Show()

        End If
    End Sub

    Private Sub FROpenSearch()
        FRCreate(RTFFinder.EnumFinderMode.Search)
        mFindReplace.Focus()
    End Sub

    Private Sub FROpenReplace()
        FRCreate(RTFFinder.EnumFinderMode.Replace)
        mFindReplace.Focus()
    End Sub

    ''' <summary>
    ''' F3 or Shift+F3 before any dialog exists opens the search dialog instead of searching.
    ''' </summary>
    Private Sub FRSearch(Optional ByVal iBAckwards As Boolean = False)
        If mFindReplace Is Nothing Then
            FROpenSearch()
        Else
            mFinder.F3(iBAckwards)
        End If
    End Sub

    Private Sub WADRTFISEditor_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        'in case Intellisense was not activated on <Tab>
        'do the activation by releasing the Shift key (after <Shift><Tab>)
        If e.KeyCode = Keys.ShiftKey AndAlso ShiftTabIsLast Then
            If Not Me.IntellisenseStateOff Then
                If Not (txtIS.Visible) Then
                    Me.txtIS.RTF_SelectionChanged(Nothing, Nothing)
                End If
            End If
            ShiftTabIsLast = False
        End If
    End Sub


    ''' <summary>
    ''' Return and Space always accept the popup entry. Tab accepts only after Up or Down was used,
    ''' and PageUp or PageDown move 12 rows only then. Shift+Tab otherwise closes the popup and
    ''' tabs. Any other key leaves the flag False, so KeyDown continues normally.
    ''' </summary>
    Private Sub txtIS_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtIS.KeyDown
        mAutocompletePopupKeyHandled = False

        If (wadconst.GlobalConst.KeyShortCuts.cEscape.isKey(e)) Then
            txtIS.Escape()
            mAutocompletePopupKeyHandled = True
            e.Handled = True
            Exit Sub
        ElseIf (wadconst.GlobalConst.KeyShortCuts.cPageDown.isKey(e)) AndAlso mAutoPopUpWasUsed Then
            txtIS.Down(12)
            mAutocompletePopupKeyHandled = True
            mAutoPopUpWasUsed = True
            e.Handled = True
            Exit Sub
        ElseIf (wadconst.GlobalConst.KeyShortCuts.cPageUp.isKey(e)) AndAlso mAutoPopUpWasUsed Then
            txtIS.Up(12)
            mAutocompletePopupKeyHandled = True
            mAutoPopUpWasUsed = True
            e.Handled = True
            Exit Sub
        ElseIf wadconst.GlobalConst.KeyShortCuts.cDown.isKey(e) Then
            txtIS.Down(1)
            mAutocompletePopupKeyHandled = True
            mAutoPopUpWasUsed = True
            e.Handled = True
            Exit Sub
        ElseIf wadconst.GlobalConst.KeyShortCuts.cUp.isKey(e) Then
            txtIS.Up(1)
            mAutocompletePopupKeyHandled = True
            mAutoPopUpWasUsed = True
            e.Handled = True
            Exit Sub
        ElseIf (wadconst.GlobalConst.KeyShortCuts.cReturn.isKey(e)) Then
            ' SuppressKeyPress keeps the accepting Enter from also inserting a line break.
            txtIS.Tab()
            mAutocompletePopupKeyHandled = True
            e.Handled = True
            e.SuppressKeyPress = True
            Exit Sub
        ElseIf (wadconst.GlobalConst.KeyShortCuts.cTab.isKey(e)) AndAlso mAutoPopUpWasUsed Then
            txtIS.Tab()
            mAutocompletePopupKeyHandled = True
            e.Handled = True
            Exit Sub
        ElseIf (wadconst.GlobalConst.KeyShortCuts.cTab.isKey(e)) AndAlso (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
            txtIS.Escape()
            TabforTabMovePressed(e)
            mAutocompletePopupKeyHandled = True
            e.Handled = True
            Exit Sub
        ElseIf wadconst.GlobalConst.KeyShortCuts.cSpace.isKey(e) Then
            txtIS.Tab()
            mAutocompletePopupKeyHandled = True
            e.Handled = True
            e.SuppressKeyPress = True
            Exit Sub
        Else
            Exit Sub
        End If
    End Sub


    Private Sub txtIS_MouseDown(ByVal sender As Object, ByVal iMouseEvent As System.Windows.Forms.MouseEventArgs) Handles txtIS.MouseDown
        If iMouseEvent.Button = MouseButtons.Left Then
            ' A left double-click accepts the entry, just as Return does.
            If iMouseEvent.Clicks = 2 Then
                txtIS.Tab()
            End If
        End If
    End Sub


    Private Sub txtIS_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtIS.VisibleChanged
        ' Every show or hide restarts the "arrows used" state, so a fresh popup needs Up or Down
        ' before Tab accepts.
        mAutoPopUpWasUsed = False
    End Sub

    'from RichTextbox
    Protected Overrides Sub OnDragDrop(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        ' The check reads drgevent.Data; when it returns False the drop is ignored and the base
        ' handler never runs, otherwise the base handler gets the checked data.
        Dim lData As IDataObject = drgevent.Data
        If RectifyClipboardXMP(lData) Then
            MyBase.OnDragDrop(New DragEventArgs(lData, drgevent.KeyState, drgevent.X, drgevent.Y, drgevent.AllowedEffect, drgevent.Effect))
        End If
    End Sub

End Class

''' <summary>
''' Lets outside callers drive the editor's KeyDown with a synthetic key and read the tabber's last
''' detail string.
''' </summary>
Public Class WADRTFTestEntryPoint
    Private mEditor As WADRTFISEditor

    Public Sub New(ByVal iEditor As WADRTFISEditor)
        mEditor = iEditor
    End Sub

    Public Function GetLastTabActionDetailString() As String
        Return WADTextTabber.sfLastTabDetailString
    End Function

    Public Sub SimulKeyPress(ByVal iKey As Keys)
        ' Only KeyDown runs; the KeyPress filters and the Shift-release handling in KeyUp are not
        ' exercised.
        mEditor.rtfeditor_KeyDown(Nothing, New KeyEventArgs(iKey))
    End Sub
End Class
