' Implements a find-and-replace dialog for rich text that owns no search logic itself; it copies
' its control values into an RTFFinder and shows that finder's events in the status bar. Control
' change handlers push each edit to mFinder as it happens, and PushValuesToFinder copies
' everything at once whenever the mode switches. The finder reports back through ModeChanged,
' FindStateChanged and ReplacedAll. Search and replace modes share one layout, shifted by 25
' pixels, so the mModeSearch guards decide whether a shift is applied. Closing only hides the
' form, so one instance and its finder state are reused.
Imports com.sap.bi.et.common
Imports com.sap.bi.et.common.appl
Imports com.sap.bi.et.common.BExControls
Imports com.sap.bi.et.common.BExSharedImageList
Imports com.sap.bi.et.wad
Imports com.sap.bi.et.wad.wadconst

Partial Public Class RTFFindReplace
    Inherits com.sap.bi.et.wad.ui.Forms.Form

    ''' <summary>
    ''' Shared across all instances; while True, a Replace mode request that arrives when the dialog
    ''' is already in replace mode is ignored.
    ''' </summary>
    Public Shared ModeFlagReplace As Boolean = True
    Sub New()

        MyBase.New()

        ' The designer code raises handlers that write to mFinder, as in the constructor below.
        mFinder = New RTFFinder(Nothing)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        SetModeSearch()
        'Add any initialization after the InitializeComponent() call

    End Sub
    ''' <summary>
    ''' iFinder must not be Nothing, because SetModeSearch calls PushValuesToFinder, which writes to
    ''' mFinder right away.
    ''' </summary>
    Sub New(ByVal iFinder As RTFFinder)

        MyBase.New()

        ' Assigned before InitializeComponent because the designer code raises change handlers
        ' that write to mFinder.
        mFinder = iFinder
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The designer positions match the replace layout, so this call moves the controls up 25
        ' pixels and hides the replace controls to start in search mode.
        SetModeSearch()
        'Add any initialization after the InitializeComponent() call


    End Sub

    ''' <summary>
    ''' Text colour used in the search and replace boxes while they hold regular expressions.
    ''' </summary>
    Dim cColorRE As System.Drawing.Color = System.Drawing.Color.DarkOliveGreen

    Friend WithEvents mFinder As RTFFinder
    ''' <summary>
    ''' Field to switch between replace and search mode. True means that we are in search mode
    ''' </summary>
    ''' <remarks></remarks>
    Dim mModeSearch As Boolean = False


    ''' <summary>
    ''' Because of the jupp (in Find(Replace) we switch the mode from outside and update the Find/Replace window
    ''' to indicate the correct mode. This leads to "recursion"/looping. To solve this issue, set this flag
    ''' while looping
    ''' </summary>
    ''' <remarks></remarks>
    Dim mFinderSetByMe As Boolean

    ''' <summary>
    ''' Display settings depending on the mode (search or replace)
    ''' </summary>
    ''' <param name="iNewMode"></param>
    ''' <remarks></remarks>
    Private Sub mFinder_ModeChanged(ByVal iNewMode As RTFFinder.EnumFinderMode) Handles mFinder.ModeChanged
        ' The layout shift is relative, so applying the same mode twice would move the controls
        ' twice; each guard below returns early when the form is already in the requested mode.
        If iNewMode = RTFFinder.EnumFinderMode.Replace Then
            ' This guard only applies while the shared ModeFlagReplace is True; when it is False,
            ' SetModeReplace runs again even in replace mode.
            If mModeSearch = False And ModeFlagReplace = True Then
                Exit Sub
            End If
            SetModeReplace()
        ElseIf iNewMode = RTFFinder.EnumFinderMode.Search Then
            If mModeSearch = True Then
                Exit Sub
            End If
            SetModeSearch()
        Else
            Log.Trace.Fail("unknown mode", "")
        End If
        ' Any mode change, including an unknown one, resets the status text.
        stbFindReplace.Text = "..."
    End Sub

    Private Sub mFinder_StateChanged(ByVal iNewState As RTFFinder.EnumFindState, ByVal iMsg As String, ByVal e As Exception) Handles mFinder.FindStateChanged
        ' Sets the default text, which the BadRegEx case below overrides with the exception
        ' message; in that case e must not be Nothing.
        stbFindReplace.Text = iMsg
        Select Case iNewState
            Case RTFFinder.EnumFindState.BadRegEx
                stbFindReplace.Text = "RegEx Compilation Error:" + e.Message
                stbFindReplace.ToolTipText = "RegEx Compilation Error:" + e.Message
            Case RTFFinder.EnumFindState.EmptySearchString
                stbFindReplace.Text = iMsg
                stbFindReplace.ToolTipText = iMsg
            Case RTFFinder.EnumFindState.NextMatch
                ' A match has been found, so there is now a selection that Replace can act on.
                btnReplace.Enabled = True

            Case RTFFinder.EnumFindState.NotFoundForward
                ' While the dialog is visible, the end-of-search message goes into the tooltip. A
                ' search run while the dialog is hidden gets a localized message box instead.
                If Me.Visible Then
                    stbFindReplace.ToolTipText = iMsg
                Else
                    Message.MsgBox(WADR3Text.WADText("F16", "The end of the document was reached."), MsgBoxStyle.OkOnly, cTxtNoMoreOccurrencesFound)
                End If
            Case RTFFinder.EnumFindState.NotFoundBackward
                If Me.Visible Then
                    stbFindReplace.ToolTipText = iMsg
                Else
                    Message.MsgBox(WADR3Text.WADText("F20", "The beginning of the document was reached."), MsgBoxStyle.OkOnly, cTxtNoMoreOccurrencesFound)
                End If
            Case Else
                stbFindReplace.ToolTipText = iMsg
        End Select
    End Sub

    Private Sub mFinder_ReplaceAll(ByVal iCnt As Integer) Handles mFinder.ReplacedAll
        ' For example, iCnt = 3 gives "Replaced 3 occurences".
        stbFindReplace.Text = "Replaced " + CStr(iCnt) + " occurences"
    End Sub

    Friend Shared ReadOnly Property cTxtNoMoreOccurrencesFound() As String
        Get
            Return WADText("F17", "No more occurrences found")
        End Get
    End Property

    ''' <summary>
    ''' Direction is not read here; the finder already holds it from the rbnUp and rbnDown handlers
    ''' and PushValuesToFinder.
    ''' </summary>
    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click

        mFinder.FindNextCurrentDirection()


    End Sub

    Private Sub txtReplace_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtReplace.TextChanged
        mFinder.sReplace = txtReplace.Text
    End Sub

    Private Sub txtSearch_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSearch.TextChanged
        mFinder.sSearch = txtSearch.Text
    End Sub

    Private Sub chkMatchcase_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMatchcase.CheckedChanged
        mFinder.MatchCase = Me.chkMatchcase.Checked
    End Sub

    Private Sub chkRegEx_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkREGEX.CheckedChanged
        mFinder.RegExSearch = Me.chkREGEX.Checked
        ' Turning regex search on or off changes whether the regex-replace option or the
        ' whole-word option is shown.
        CheckRegExReplState()
        If Me.chkREGEX.Checked Then
            txtSearch.ForeColor = cColorRE
        Else
            txtSearch.ForeColor = System.Drawing.Color.Black
        End If
    End Sub

    Private Sub btnReplace_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReplace.Click

        mFinder.Replace()


    End Sub
    ''' <summary>
    ''' Moves the options, direction group and Close button down 25 pixels and grows the form by the
    ''' same amount to make room for the replace row. This must only run when the form is in search
    ''' mode.
    ''' </summary>
    Private Sub SetModeReplace()
        Icon = Image2Icon(SmallImageList.Images(577))
        mModeSearch = False

        chkMatchcase.Location = New System.Drawing.Point(chkMatchcase.Location.X, chkMatchcase.Location.Y + 25)
        chkREGEX.Location = New System.Drawing.Point(chkREGEX.Location.X, chkREGEX.Location.Y + 25)
        chkREGExRepl.Location = New System.Drawing.Point(chkREGExRepl.Location.X, chkREGExRepl.Location.Y + 25)
        chkWordOnly.Location = New System.Drawing.Point(chkWordOnly.Location.X, chkWordOnly.Location.Y + 25)
        grpDirection.Location = New System.Drawing.Point(grpDirection.Location.X, grpDirection.Location.Y + 25)
        btnClose.Location = New System.Drawing.Point(btnClose.Location.X, btnClose.Location.Y + 25)
        Me.Size = New System.Drawing.Size(Size.Width, Size.Height + 25)
        lblReplace.Visible = True
        txtReplace.Visible = True
        btnReplace.Visible = True
        btnReplaceAll.Visible = True
        btnReplaceExpand.Visible = False

        ' Hidden first; CheckRegExReplState below shows it again if regex search is on.
        chkREGExRepl.Visible = False

        If mFinder.RegExSearch Then
            Text = "Replace Regular Expression"
        Else
            Text = "Replace String"
        End If

        CheckRegExReplState()

        ' Reports the new mode and all current control values to the finder.
        PushValuesToFinder()

    End Sub

    ''' <summary>
    ''' The regex-replace option and the whole-word option are never shown together. For example,
    ''' with regex search on in replace mode, chkREGExRepl is shown, chkWordOnly is hidden, and the
    ''' replace text turns green only if regex replace is checked. In every other case, only
    ''' chkWordOnly is shown.
    ''' </summary>
    Private Sub CheckRegExReplState()
        If mFinder.RegExSearch AndAlso Not mModeSearch Then
            chkREGExRepl.Visible = True
            chkWordOnly.Visible = False
            If chkREGExRepl.Checked Then
                txtReplace.ForeColor = cColorRE
            Else
                txtReplace.ForeColor = System.Drawing.Color.Black
            End If

        Else
            chkWordOnly.Visible = True
            chkREGExRepl.Visible = False
            txtReplace.ForeColor = System.Drawing.Color.Black
        End If
    End Sub

    ''' <summary>
    ''' Reverses SetModeReplace: it moves the controls up 25 pixels and shrinks the form.
    ''' </summary>
    Private Sub SetModeSearch()
        Icon = Image2Icon(SmallImageList.Images(27))
        mModeSearch = True

        lblReplace.Visible = False
        txtReplace.Visible = False
        btnReplace.Visible = False
        btnReplaceAll.Visible = False
        btnReplaceExpand.Visible = True
        chkREGExRepl.Visible = False


        chkMatchcase.Location = New System.Drawing.Point(chkMatchcase.Location.X, chkMatchcase.Location.Y - 25)
        chkREGEX.Location = New System.Drawing.Point(chkREGEX.Location.X, chkREGEX.Location.Y - 25)
        chkREGExRepl.Location = New System.Drawing.Point(chkREGExRepl.Location.X, chkREGExRepl.Location.Y - 25)
        chkWordOnly.Location = New System.Drawing.Point(chkWordOnly.Location.X, chkWordOnly.Location.Y - 25)
        grpDirection.Location = New System.Drawing.Point(grpDirection.Location.X, grpDirection.Location.Y - 25)
        btnClose.Location = New System.Drawing.Point(btnClose.Location.X, btnClose.Location.Y - 25)
        Me.Size = New System.Drawing.Size(Size.Width, Size.Height - 25)
        Text = "Find String"
        PushValuesToFinder()
    End Sub

    Private Sub PushValuesToFinder()
        ' Setting mFinder.Mode can raise ModeChanged back into this form. mModeSearch is already
        ' updated, so the handler returns early, and this flag stops a nested push if that path
        ' comes back here.
        If Not mFinderSetByMe Then
            mFinderSetByMe = True

            Select Case mModeSearch
                Case True
                    'Search
                    mFinder.Mode = RTFFinder.EnumFinderMode.Search
                Case Else
                    'Replace
                    mFinder.Mode = RTFFinder.EnumFinderMode.Replace
            End Select


            mFinderSetByMe = False
            ' The bulk property writes are bracketed by fNoUpdate. DirectionBackwards is written
            ' after the flag is cleared.
            mFinder.fNoUpdate = True
            mFinder.sReplace = txtReplace.Text
            mFinder.sSearch = txtSearch.Text
            mFinder.WordOnly = Me.chkWordOnly.Checked
            mFinder.RegExSearch = Me.chkREGEX.Checked
            mFinder.MatchCase = Me.chkMatchcase.Checked

            mFinder.fNoUpdate = False
            mFinder.DirectionBackwards = Me.rbnUp.Checked


        End If
    End Sub


    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Only hides the form; the instance and the finder keep their state for the next time it
        ' is shown.
        Me.Visible = False
    End Sub

    Private Sub btnReplaceAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReplaceAll.Click
        mFinder.ReplaceAll()
    End Sub

    Private Sub rbnDown_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbnDown.CheckedChanged
        ' Only rbnDown has a handler. When the two buttons are exclusive, checking rbnUp unchecks
        ' rbnDown, so this handler still fires.
        mFinder.DirectionBackwards = Not rbnDown.Checked
    End Sub

    ''' <summary>
    ''' Always starts with the search icon, whatever the current mode.
    ''' </summary>
    Private Sub RTFFindReplace_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'standard behavior
        Me.Icon = Image2Icon(SmallImageList.Images(27))
        'restore values
        txtSearch.RegGetValue("BEXFINDREPLACE", "SEARCH", BExControlsConst.EnumRegMode.RegModeHistory)
        ' Values are restored from saved history under the BEXFINDREPLACE key. If a restored value
        ' changes a control, that control's change handler forwards it to mFinder.
        txtReplace.RegGetValue("BEXFINDREPLACE", "REPLACE", BExControlsConst.EnumRegMode.RegModeHistory)
        chkREGEX.RegGetValue("BEXFINDREPLACE", "REGEX", BExControlsConst.EnumRegMode.RegModeHistory)
        chkMatchcase.RegGetValue("BEXFINDREPLACE", "MATCHCASE", BExControlsConst.EnumRegMode.RegModeHistory)
        chkWordOnly.RegGetValue("BEXFINDREPLACE", "WordOnly", BExControlsConst.EnumRegMode.RegModeHistory)
        chkREGExRepl.RegGetValue("BEXFINDREPLACE", "REGEXREPL", BExControlsConst.EnumRegMode.RegModeHistory)
        'texts
        btnFind.Text = RTFFindReplace.WADText("F02", "&Find Next")
        btnReplace.Text = RTFFindReplace.WADText("F03", "&Replace")
        btnReplaceAll.Text = RTFFindReplace.WADText("F04", "Replace &All")
        ' The expand button uses the same text key and label as the real Replace button.
        btnReplaceExpand.Text = RTFFindReplace.WADText("F03", "&Replace")
        lblFind.Text = RTFFindReplace.WADText("F01", "Find:")
        lblReplace.Text = RTFFindReplace.WADText("F05", "Replace with:")
        chkMatchcase.Text = RTFFindReplace.WADText("F06", "Match Case")
        chkREGEX.Text = RTFFindReplace.WADText("F07", "Regular Expression")
        chkWordOnly.Text = RTFFindReplace.WADText("F08", "Match Whole word only")
        grpDirection.Text = RTFFindReplace.WADText("F09", "Direction")
        rbnDown.Text = RTFFindReplace.WADText("F10", "Down")
        rbnUp.Text = RTFFindReplace.WADText("F11", "Up")
        btnClose.Text = RTFFindReplace.WADText("F12", "Close")
    End Sub


    ''' <summary>
    ''' Looks up a localized text by key in the shared text pool and falls back to iDefault.
    ''' </summary>
    Friend Shared Function WADText(ByVal ikey As String, ByVal iDefault As String) As String
        Return Communication.BExTextPool.BWTextReport("RSWADWADTEXTS", ikey, iDefault)
    End Function

    Private Sub chkWordOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkWordOnly.CheckedChanged
        mFinder.WordOnly = Me.chkWordOnly.Checked
    End Sub

    Private Sub chkREGExRepl_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkREGExRepl.CheckedChanged
        ' Re-evaluates the replace box colour, which depends on this checkbox.
        mFinder.RegExReplace = Me.chkREGExRepl.Checked
        CheckRegExReplState()
    End Sub

    Private Sub RTFFindReplace_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Cancelling the close keeps the form alive so the owner can show it again.
        e.Cancel = True
        Me.Visible = False
    End Sub

    Private Sub btnReplaceExpand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReplaceExpand.Click
        ' The expand button is only visible in search mode, so a click in replace mode is logged
        ' as a failure and ignored.
        If mModeSearch Then
            SetModeReplace()
        Else
            Log.Trace.Fail("Replace Button Expand clicked in replace mode! Not allowed!", "")
        End If

    End Sub

    Private Sub RTFFindReplace_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' The shortcuts go through mFinder_ModeChanged, so they use the same guards against
        ' applying a mode twice and also push the values to the finder.
        If GlobalConst.KeyShortCuts.cOpenSearch.isKey(e) Then
            mFinder_ModeChanged(RTFFinder.EnumFinderMode.Search)
            e.Handled = True
        End If
        If GlobalConst.KeyShortCuts.cOpenReplace.isKey(e) Then
            Me.mFinder_ModeChanged(RTFFinder.EnumFinderMode.Replace)
            e.Handled = True
        End If
    End Sub
End Class
