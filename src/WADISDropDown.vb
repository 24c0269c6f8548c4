' Provides a completion drop-down list that follows the caret of a WADRTFISEditor.
' InitDTSIntellisense loads a typed dataset of prefixes (HEADMATCH) and insertable entries
' (ISINSERTS), and SetRTF attaches the editor, whose events then drive the list. On each caret
' move, State_ReAssess looks for a known prefix before the caret, State_SetGroup records it, and
' State_ReFilter narrows ISINSERTS by category and by the text typed after the prefix. Tab writes
' the chosen entry into the editor. A state enum controls visibility: a debounce timer delays
' reassessment, and a 300 ms timer repositions the list on the UI thread through Invoke.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Data
Imports System.Data.Odbc

Imports com.sap.bi.et.common
Imports com.sap.bi.et.common.appl
Imports com.sap.bi.et.wad.ui.Forms


Public Class WADISDropDown

  Friend arrHEADMATCH As System.Array
  ''' <summary>
  ''' Sorted by ORDER so that State_ReAssess tries exact prefixes in that order and takes the first
  ''' one that ends at the caret.
  ''' </summary>
  Friend WithEvents dtvHEADMATCH As System.Data.DataView
  ''' <summary>
  ''' Paired with HEADMATCH rows by position only: the n-th regex is taken to belong to
  ''' DtsIS1.HEADMATCH.Rows(n), so the array must follow the table's row order, as GenerateRCIArr
  ''' produces it.
  ''' </summary>
  Private Shared ArrayISHEADMatchRE() As System.Text.RegularExpressions.Regex

  Public Shared TrcIS As New TraceSwitch("TRCIS", "Trace Intellisense")

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call

  End Sub


  ''' <summary>
  ''' Must run before any caret event reaches RTF_SelectionChanged, which asserts on mDTSISFilled.
  ''' It can adopt a given dataset (rebinding dtvLIST to its ISINSERTS) and can reload rows from an
  ''' XML file; either argument may be omitted.
  ''' </summary>
  Friend Sub InitDTSIntellisense(Optional ByVal IDTS As dtsIS = Nothing, Optional ByVal iDTSISSourceFileFN As String = Nothing)
    Me.DtsIS1.BeginInit()
      DtsIS1.DataSetName = "dtsIS"
      DtsIS1.Locale = New System.Globalization.CultureInfo("de-DE")

      Dim pth As String = BExFileServices.GetEntryAssemblyDirectory()

      ' The local directory is pushed here and popped after the XML read, so the pair brackets the
      ' file access.
      BExFileServices.PushToLocalDirFN(pth)

      If Not IDTS Is Nothing Then
        Me.DtsIS1 = IDTS
        Me.dtvLIST.Table = Me.DtsIS1.ISINSERTS
      End If

      If Not iDTSISSourceFileFN = String.Empty Then
        ' Clearing first means the file's rows replace the current ones instead of merging with
        ' them. A ConstraintException is logged and reported, and initialisation then continues
        ' with whatever rows were read.
        Me.DtsIS1.Clear()
        Try
          Me.DtsIS1.ReadXml(iDTSISSourceFileFN)
        Catch ein As ConstraintException
          log.Debug.Exception("$Constraint failed in File (CHECK ID Exhaustion! fix in Metadatageneration) " + iDTSISSourceFileFN, ein)
          MsgBox("FATAL 676: A Fatal Constraint violation Occurred when attempting to read the ISDTS, likely cause is: ID Space exhausted. " + vbCrLf + _
          "Presumably you have been defining/altering custom Items and Parameters." + vbCrLf + _
          " Please contact SAP and supply the contents of the file " + iDTSISSourceFileFN + vbCrLf +
          " As a temporary workaround, you have to remove some parameters/items", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "Fatal 676")
        End Try

      End If

      BExFileServices.PopLocalDir()

      dtvHEADMATCH = New DataView
      Me.dtvHEADMATCH.BeginInit()
      dtvHEADMATCH.BeginInit()
      dtvHEADMATCH.Table = DtsIS1.HEADMATCH
      dtvHEADMATCH.Sort = "ORDER"
      dtvHEADMATCH.EndInit()

      DtsIS1.EndInit()

    Me.DtsIS1.EndInit()
      ArrayISHEADMatchRE = WADRTFIsRegExLoader.WADISHeadMatchRE()
      ' Fewer compiled regexes than rows is allowed, but more is not, because State_ReAssess
      ' indexes HEADMATCH.Rows by regex position.
      log.Debug.Assert(ArrayISHEADMatchRE.Length <= DtsIS1.HEADMATCH.Rows.Count, "No information provided", "")

    ' With verbose tracing on, the whole dataset is written to a temporary file for inspection.
    If BExTrace.TrcApp.TraceVerbose Then
      Dim dumpFN As String = BExFileServices.GetTempFileNameFN()
      log.Push("$Dump DtsIS1 to " & dumpFN)
      DtsIS1.WriteXml(dumpFN) ' put the file to disk
    End If

    mDTSISFilled = True

  End Sub

  ''' <summary>
  ''' Builds one RegexCompilationInfo per HEADMATCH row, with the pattern PREFIX followed by one or
  ''' more letters, digits or underscores. Classes are named eREClassName plus the row index
  ''' (WADISHeadMatchRE0, WADISHeadMatchRE1, …) in namespace eNSPrefix, and both names are handed
  ''' back through the ByRef arguments. The index order is what ArrayISHEADMatchRE relies on.
  ''' </summary>
  Public Function GenerateRCIArr(ByRef eREClassName As String, ByRef eNSPrefix As String) As System.Text.RegularExpressions.RegexCompilationInfo()

    eREClassName = "WADISHeadMatchRE"
    eNSPrefix = "com.sap.bi.et.wad.rtfis.re"

    Dim copyOut(DtsIS1.HEADMATCH.Rows.Count - 1) As System.Text.RegularExpressions.RegexCompilationInfo
    Dim HeadMatchText As String
    Dim i As Integer = 0
    For Each head As dtsIS.HEADMATCHRow In DtsIS1.HEADMATCH.Rows
      HeadMatchText = head.PREFIX & "[a-zA-Z0-9_]+"
      ' Constructing the Regex throws on an invalid pattern, so a bad PREFIX fails here before its
      ' compilation info is stored.
      Dim IsRE As New System.Text.RegularExpressions.Regex(HeadMatchText) 'ISExpr

      'public RegexCompilationInfo( pattern,  options,  name,  nspace,  ispublic)
      copyOut(i) = New System.Text.RegularExpressions.RegexCompilationInfo(HeadMatchText, System.Text.RegularExpressions.RegexOptions.None, eREClassName & i.ToString, eNSPrefix, True)
      i = i + 1
    Next

    Return copyOut

  End Function

  ''' <summary>
  ''' Set at the end of InitDTSIntellisense; checked by the assertion in RTF_SelectionChanged.
  ''' </summary>
  Private mDTSISFilled As Boolean = False

  Protected oCurrentPrefixTyped As String
  ''' <summary>
  ''' Nothing is ignored completely. An empty string is stored but leaves the filter unchanged. A
  ''' non-empty value filters dtvLIST to TEXT values beginning with it, with quotes doubled for the
  ''' RowFilter literal, so O'Ne becomes TEXT LIKE 'O''Ne*'.
  ''' </summary>
  Friend Property CurrentPrefixTyped() As String
    Get
      Return Me.oCurrentPrefixTyped
    End Get
    Set(ByVal Value As String)
      If Not Value Is Nothing Then
        oCurrentPrefixTyped = Value

        If Value.Length > 0 Then
          dtvLIST.BeginInit()
          dtvLIST.RowFilter = "TEXT LIKE '" & oCurrentPrefixTyped.Replace("'", "''") & "*'"
          dtvLIST.EndInit()

          BeginUpdate()
          DataSource = dtvLIST
          DisplayMember = "DISPLAYTEXT"
          If TrcIS.TraceInfo Then log.Push("$Set DtV NEW ")
          EndUpdate()
          Refresh()
        End If
        Me.doDebug()
      End If

    End Set

  End Property

  Public Event CompleteString(ByVal iCompletionString As String)

  ''' <summary>
  ''' Gives Nothing for an empty list, for no selection, or when value help was cancelled. Otherwise
  ''' it gives the value-help result if there is one, or else the row's SHORTINSERT.
  ''' </summary>
  Private ReadOnly Property oCurrentPickString() As String
    Get
      If dtvLIST.Count = 0 Then Return Nothing
      If SelectedItem Is Nothing Then Return Nothing
      log.Debug.Assert(Not (CType(CType(SelectedItem, DataRowView).Row, dtsIS.ISINSERTSRow).SHORTINSERT Is DBNull.Value), " Error: DBNULL for " & CType(CType(SelectedItem, DataRowView).Row, dtsIS.ISINSERTSRow).DISPLAYTEXT, "")
      Dim lCompletedString As String = GetCompletedReplacement(CType(CType(SelectedItem, DataRowView).Row, dtsIS.ISINSERTSRow))
      ' The marker string is what GetCompletedReplacement returns when the value-help dialog was
      ' cancelled or gave no values.
      If lCompletedString = "<|>#-##-CANCEL-##-##<|>" Then Return Nothing
      If lCompletedString IsNot Nothing Then Return lCompletedString
      Return CType(CType(SelectedItem, DataRowView).Row, dtsIS.ISINSERTSRow).SHORTINSERT
    End Get
  End Property

  ''' <summary>
  ''' Inserts the row's INITIALINSERT, or the value-help result in its place, and puts the caret
  ''' COFFINITIALINSERT characters into it. A row without INITIALINSERT falls back to a plain
  ''' Tab_Insert.
  ''' </summary>
  Private Sub Tab_Initial()
    Dim lCompletedString As String = GetCompletedReplacement(CType(CType(SelectedItem, DataRowView).Row, dtsIS.ISINSERTSRow))
    If lCompletedString = "<|>#-##-CANCEL-##-##<|>" Then Return
    If lCompletedString Is Nothing Then
      lCompletedString = CType(CType(SelectedItem, DataRowView).Row, dtsIS.ISINSERTSRow).INITIALINSERT
    End If
    Dim lCurOffs As Integer = CType(CType(SelectedItem, DataRowView).Row, dtsIS.ISINSERTSRow).COFFINITIALINSERT
    If lCompletedString Is Nothing Then
      Tab_Insert()
      Me.State_ReAssess()
      Exit Sub
    End If

    Tab_InsertSimple(lCompletedString, lCurOffs)

    Me.State_ReAssess()
  End Sub

  ''' <summary>
  ''' Rows with a null or empty QUICKMATCH are inserted plainly. Otherwise, text right after the
  ''' caret that QUICKMATCH matches is replaced instead of being left behind.
  ''' </summary>
  Private Sub Tab_InsertReplace()
    Dim lCompletedString As String = ""
    If CType(SelectedItem, DataRowView).Item("QUICKMATCH") Is DBNull.Value OrElse CStr(CType(SelectedItem, DataRowView).Item("QUICKMATCH")).Length = 0 Then
      Me.Tab_Insert()
      Exit Sub
    End If
    lCompletedString = GetCompletedReplacement(CType(CType(SelectedItem, DataRowView).Row, dtsIS.ISINSERTSRow))
    If lCompletedString = "<|>#-##-CANCEL-##-##<|>" Then Return

    ' The text after the cursor is matched by the row's QUICKMATCH, never by the completion.
    Dim lMR As Regex = New Regex(CType(CType(SelectedItem, DataRowView).Row, dtsIS.ISINSERTSRow).QUICKMATCH)
    ' Match(text, start) may find a hit further on, so the Index check accepts only a match that
    ' begins exactly at the caret.
    Dim lMatch As Match = lMR.Match(Me.oRTF.Text, Me.oRTF.SelectionStart)
    If lMatch.Success AndAlso lMatch.Index = Me.oRTF.SelectionStart Then
      Me.Tab_Replace(lMatch)
    Else
      Tab_Insert()
    End If

  End Sub

  ''' <summary>
  ''' Removes the matched text after the caret, then the filter text typed before it, and inserts
  ''' the completion (or QUICKREPLACE) where that filter text began. Example: filter head "fo",
  ''' caret 12 → head offset 10; inserting "foobar" puts the caret at 10 + 6 plus any
  ''' RemoveInsertOffset shift.
  ''' </summary>
  Private Sub Tab_Replace(ByVal iMatch As Match)

    Dim lCompletedString As String = GetCompletedReplacement(CType(CType(SelectedItem, DataRowView).Row, dtsIS.ISINSERTSRow))

    If lCompletedString = "<|>#-##-CANCEL-##-##<|>" Then Return

    If lCompletedString Is Nothing Then
      lCompletedString = CStr(CType(SelectedItem, DataRowView).Item("QUICKREPLACE"))
    End If

    Me.oRTF.TextManip.Remove(iMatch.Index, iMatch.Length)
    'previously, must be  pass 2: currentispos.Startpos-currentpref.length, >currentispos.startpos - header length

    Dim lExchangeCount As Integer = oCurrentFilterHeadString.Length
    Dim lNewOffsetHead As Integer = Me.oRTF.SelectionStart - lExchangeCount
    Me.oRTF.TextManip.Remove(lNewOffsetHead, lExchangeCount)


    Me.oRTF.TextManip.Insert(lNewOffsetHead, lCompletedString)
    ' RemoveInsertOffset returns zero or a negative count, which pulls the caret back by the
    ' number of characters it deleted.
    Dim SCurrentLogicOffset As Integer = Me.RemoveInsertOffset()
    Me.oRTF.SelectionStart = lNewOffsetHead + lCompletedString.Length + SCurrentLogicOffset

    Me.oState = EnumDDStates.HIDDEN
    Me.State_ReAssess()

  End Sub

  ''' <summary>
  ''' Inserts the pick string and leaves the caret at its end, because the cursor offset passed is
  ''' the string's length.
  ''' </summary>
  Private Sub Tab_Insert()

    Dim lPickString As String = Me.oCurrentPickString
    Tab_InsertSimple(lPickString, lPickString.Length)

  End Sub

  ''' <summary>
  ''' Replaces the filter text just before the caret (oCurrentFilterHeadString) with theString.
  ''' Example: caret 15, head "ab" → characters 13–14 are removed and theString goes in at 13. The
  ''' caret lands at 13 + iCursorOffset plus the RemoveInsertOffset shift, and the list is hidden
  ''' afterwards.
  ''' </summary>
  Private Sub Tab_InsertSimple(ByVal theString As String, Optional ByVal iCursorOffset As Integer = 0)

    Dim lExchangeCount As Integer = oCurrentFilterHeadString.Length
    ' must be  pass 2: currentispos.Startpos-currentpref.length, >currentispos.startpos - header length

    Dim SSelNewOffsetHead As Integer = Me.oRTF.SelectionStart - lExchangeCount
    Me.oRTF.TextManip.Remove(SSelNewOffsetHead, lExchangeCount)

    Me.oRTF.TextManip.Insert(SSelNewOffsetHead, theString)
    Dim SCurrentLogicOffset As Integer = Me.RemoveInsertOffset()

    ' The cursor lands iCursorOffset characters into the inserted text.
    Me.oRTF.SelectionStart = SSelNewOffsetHead + iCursorOffset + SCurrentLogicOffset

    Me.oState = EnumDDStates.HIDDEN
  End Sub

  ''' <summary>
  ''' Only for prefixes whose HEADMATCH row sets INSERTDELOFFSET: it deletes INSERTDELLENGTH
  ''' characters at prefix start + offset and returns minus that length. Example: start 20, offset
  ''' 1, length 2 → characters 21–22 are removed and −2 is returned.
  ''' </summary>
  Private Function RemoveInsertOffset() As Integer
    If oCurrentHEADMATCH.IsINSERTDELOFFSETNull() Then Return 0

    Me.oRTF.TextManip.Remove(oCurrentStartPos + oCurrentHEADMATCH.INSERTDELOFFSET, oCurrentHEADMATCH.INSERTDELLENGTH)
    Return -1 * oCurrentHEADMATCH.INSERTDELLENGTH

  End Function

  ''' <summary>
  ''' Returns False, changing nothing, unless the list is DROPPED or PICKED and a usable pick
  ''' exists. Resetting mResetCurrentPickString makes this Tab recompute the completion, so value
  ''' help is raised once here and the later helpers reuse the cached result for the same row.
  ''' </summary>
  Public Function Tab() As Boolean
    Me.mResetCurrentPickString = True
    If Not (Me.oState = EnumDDStates.PICKED Or Me.oState = EnumDDStates.DROPPED) Then
      Return False
    End If

    Dim CP As String = Me.oCurrentPickString
    Select Case CP

      Case Nothing, Is = "", Is = "<|>#-##-CANCEL-##-##<|>" : Return False

    End Select
    Dim lregInsertMatch As String = ""

    ' If the row's INSERTMATCH matches exactly at the caret, the insert/replace path is used;
    ' otherwise INITIALINSERT is used. Rows without INSERTMATCH always take the insert/replace
    ' path.
    If Not CType(SelectedItem, DataRowView).Item("INSERTMATCH") Is DBNull.Value AndAlso CStr(CType(SelectedItem, DataRowView).Item("INSERTMATCH")).Length > 0 Then
      'If no custombehavior possible, fall back
      lregInsertMatch = CStr(CType(SelectedItem, DataRowView).Item("INSERTMATCH"))
      Dim lMR As Regex = New Regex(lregInsertMatch)
      Dim lMatch As Match = lMR.Match(Me.oRTF.Text, Me.oRTF.SelectionStart)
      If lMatch.Success AndAlso lMatch.Index = Me.oRTF.SelectionStart Then
        'we have a match at the sel
        Me.Tab_InsertReplace()
      Else
        Me.Tab_Initial()
      End If

    Else
      Me.Tab_InsertReplace()
    End If
    Return True

  End Function

  ''' <summary>
  ''' Acts only while DROPPED or PICKED. It wraps to the first item past the end or when nothing is
  ''' selected: with 10 items, index 8 and a step of 3, 11 is not below 10, so the selection becomes
  ''' 0. An empty list just stays DROPPED.
  ''' </summary>
  Public Sub Down(Optional ByVal iNumberToScroll As Integer = 1)
    If Me.oState = EnumDDStates.PICKED Or Me.oState = EnumDDStates.DROPPED Then
      If Items.Count = 0 Then
        Me.oState = EnumDDStates.DROPPED
        Exit Sub
      End If

      Me.oState = EnumDDStates.PICKED
      If Me.SelectedIndex >= 0 AndAlso Me.SelectedIndex + iNumberToScroll < Items.Count Then
        Me.SelectedIndex += iNumberToScroll
      Else
        Me.SelectedIndex = 0
      End If
    End If
    Me.ResizeRedraw = True

  End Sub

  ''' <summary>
  ''' Unlike Down, this clamps at the top instead of wrapping: index 2 with a step of 5 gives 0, and
  ''' so does no selection (−1).
  ''' </summary>
  Public Sub Up(Optional ByVal iNumberToScroll As Integer = 1)
    If Me.oState <> EnumDDStates.PICKED And Me.oState <> EnumDDStates.DROPPED Then Exit Sub
    If Items.Count = 0 Then
      Me.oState = EnumDDStates.DROPPED
      Exit Sub
    End If

    Me.oState = EnumDDStates.PICKED


    If Me.SelectedIndex - iNumberToScroll >= 0 Then
      Me.SelectedIndex -= iNumberToScroll
    Else

      Me.SelectedIndex = 0
    End If


  End Sub

  ''' <summary>
  ''' Because oRTF is declared WithEvents, assigning it here hooks every Handles oRTF handler in
  ''' this class to the new editor.
  ''' </summary>
  Public Sub SetRTF(ByVal iRTF As WADRTFISEditor)
    Me.oRTF = iRTF

  End Sub

  Protected WithEvents oRTF As WADRTFISEditor
  Protected ooState As EnumDDStates = EnumDDStates.HIDDEN

  ''' <summary>
  ''' DROPPED is shown but not yet navigated, PICKED means Up or Down moved the selection, and
  ''' COLLAPSED is set by Escape and lasts until the caret reaches a delimiter.
  ''' </summary>
  Enum EnumDDStates
    HIDDEN
    DROPPED
    PICKED
    COLLAPSED
    COMPLETED
  End Enum
  ''' <summary>
  ''' Visibility changes only on transitions. COLLAPSED and HIDDEN hide a visible list. DROPPED
  ''' positions a hidden list, shows it and moves it to child index 0 (the front of the z-order).
  ''' PICKED leaves visibility alone.
  ''' </summary>
  Protected Property oState() As EnumDDStates
    Get
      Return Me.ooState
    End Get
    Set(ByVal Value As EnumDDStates)


      If Value = EnumDDStates.COLLAPSED And Me.Visible Then
        Me.Visible = False
        If TrcIS.TraceInfo Then log.Push("Vis Of oState 1")
      ElseIf Value = EnumDDStates.DROPPED And Not Me.Visible Then
        Me.DoPosition()
        Me.Visible = True
        Me.Parent.Controls.SetChildIndex(Me, 0)

        Me.Show()
        Me.Refresh()
        If TrcIS.TraceInfo Then log.Push("setVIs in oState Set")
      ElseIf Value = EnumDDStates.HIDDEN And Me.Visible Then
        Me.Visible = False
        If TrcIS.TraceInfo Then log.Push("Vis False Of oState 2")
      End If

      Me.ooState = Value
    End Set

  End Property

  ''' <summary>
  ''' Debounce timer: each TimerGuard_State_ReAssess restarts it, and its Tick stops it before
  ''' reassessing, so a burst of caret events leads to a single reassessment.
  ''' </summary>
  Friend WithEvents mTimerRC As com.sap.bi.et.wad.ui.Forms.Timer

  ''' <summary>
  ''' True for a caret move of 0 or 1 characters since oLastCursorPos. From 40, moving to 41 counts
  ''' as incremental, while 42 counts as a jump.
  ''' </summary>
  Protected Function IncrementalMove() As Boolean
    If Math.Abs(Me.oRTF.SelectionStart - oLastCursorPos) >= 2 Then
      Return False
    Else
      Return True
    End If

  End Function

  ''' <summary>
  ''' The one-shot flag is consumed on read: it suppresses completion once and is then cleared.
  ''' Holding Alt or Ctrl also suppresses it.
  ''' </summary>
  Private ReadOnly Property IntellisenseOff() As Boolean
    Get

      If oRTF.IntellisenseStateOff Then
        Return True
      ElseIf oRTF.IntellisenseStateOffOnce Then
        oRTF.IntellisenseStateOffOnce = False
        Return True
      ElseIf (ModifierKeys And Keys.Alt) = Keys.Alt Then
        Return True
      ElseIf (ModifierKeys And Keys.Control) = Keys.Control Then
        Return True
      ElseIf (ModifierKeys And Keys.ControlKey) = Keys.ControlKey Then
        Return True
      Else
        Return False
      End If
    End Get
  End Property

  Friend Sub RTF_TextChanged(ByVal obj As Object, ByVal args As EventArgs) Handles oRTF.TextChanged
  End Sub

  Protected oLastCursorPos As Integer = 0

  ''' <summary>
  ''' Main driver. Small caret steps are handled per state, while jumps reassess immediately if the
  ''' list is visible and after the debounce if it is not.
  ''' </summary>
  Friend Sub RTF_SelectionChanged(ByVal obj As Object, ByVal args As EventArgs) Handles oRTF.SelectionChanged
    If Me.oRTF.ChecksOff OrElse Me.IntellisenseOff Then Return



    log.Debug.Assert(Me.mDTSISFilled, "Please Call rtfeditor->initDTSIs on load ", "")

    If TrcIS.TraceInfo Then
      log.Push("State is : " & CType(oState, Integer).ToString)
    End If

    If IncrementalMove() Then

      Select Case Me.oState

        Case EnumDDStates.COLLAPSED ' STate is collapsed, just check if cursorleaves border
          State_CheckBorderCrossed()

        Case EnumDDStates.HIDDEN ' State is hidden
          ' 1 incremental move, try to match
          Me.TimerGuard_State_ReAssess()

        Case EnumDDStates.DROPPED 'state is dropped or picked
          Me.State_ReFilter(True)

        Case EnumDDStates.PICKED
          Me.State_ReFilter(True)

      End Select

      ' Updated only on incremental moves; on jumps, State_Init inside State_ReAssess
      ' resynchronises it.
      Me.oLastCursorPos = Me.oRTF.SelectionStart


    Else
      If Me.Visible Then
        Me.State_ReAssess()
      Else
        Me.TimerGuard_State_ReAssess()
      End If

    End If

    Me.doDebug()
  End Sub

  ''' <summary>
  ''' Only an open list collapses, and it stays collapsed until State_CheckBorderCrossed sees a
  ''' delimiter.
  ''' </summary>
  Friend Sub Escape()
    If Me.oState = EnumDDStates.DROPPED Or Me.oState = EnumDDStates.PICKED Then
      Me.oState = EnumDDStates.COLLAPSED
    End If
  End Sub

  Protected Sub TimerGuard_State_ReAssess()
    SyncLock Me.mTimerRC
      Me.mTimerRC.Stop()
      Me.mTimerRC.Start()
    End SyncLock

  End Sub

  Private Sub mTimerRC_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mTimerRC.Tick
    Me.mTimerRC.Stop()
    Me.State_ReAssess()
  End Sub

  ''' <summary>
  ''' First pass: in ORDER, a PREFIX ending exactly at the caret opens its group with empty filter
  ''' text, e.g. a 2-character prefix with the caret at 10 gives start position 8. Second pass:
  ''' compiled regexes are run over a window around the caret, and a word that begins with a prefix
  ''' and spans the caret opens that group at the match index.
  ''' </summary>
  Public Overridable Sub State_ReAssess()

    Me.State_Init()
    Dim RTFCursor As Integer = Me.oRTF.SelectionStart
    Dim lKR As dtsIS.HEADMATCHRow

    Dim lPref As String = ""

    For Each lDRV As DataRowView In Me.dtvHEADMATCH
      lKR = CType(lDRV.Row, dtsIS.HEADMATCHRow)
      lPref = lKR.PREFIX
      Dim lText As String
      SyncLock oRTF
        lText = oRTF.Text
      End SyncLock

      If lText Is String.Empty Then Exit Sub

      Dim lStringPos As Integer = oRTF.SelectionStart
      If lPref.Length <= lStringPos Then
        If lText.Substring(lStringPos - lPref.Length).StartsWith(lPref) Then
          Me.State_SetGroup(lKR, lPref, lKR.CAT, lStringPos - lPref.Length)
          Exit Sub
        End If
      End If
    Next

    ' Example: caret 250 in 1000 characters → window start 150, length min(250+30−150, 1000−1−150)
    ' = 130, so 150–279 is scanned. Near the start of the text the window begins at 0.
    Dim lMin As Integer = Me.oRTF.SelectionStart - 100
    If lMin < 0 Then lMin = 0
    Dim lMaxiL As Integer = Math.Min(Me.oRTF.SelectionStart + 30 - lMin, Me.oRTF.Text.Length - 1 - lMin)

    If lMaxiL <= 0 Then
      Me.State_Init()
      Exit Sub
    End If

    Dim iISH As Integer = 0
    Dim IsRE As System.Text.RegularExpressions.Regex

    For Each IsRE In ArrayISHEADMatchRE

      lKR = Nothing
      lPref = Nothing

      Dim IsMatch As System.Text.RegularExpressions.Match = IsRE.Match(Me.oRTF.Text, lMin, lMaxiL) ' only match when cursor like or greater
      Do While IsMatch.Success
        ' haven't found none or new is the same
        If lKR Is Nothing Then
          ' The row comes from the unsorted table by regex index, not from the ORDER-sorted view
          ' used in the first pass.
          lKR = CType(Me.DtsIS1.HEADMATCH.Rows(iISH), dtsIS.HEADMATCHRow)
          lPref = lKR.PREFIX
        End If

        ' The prefix must end at or before the caret and the match must end after it. Example:
        ' match at 100, length 8, prefix length 2, caret 105 → accepted; with the caret at 108 it
        ' is rejected.
        If IsMatch.Index < RTFCursor AndAlso IsMatch.Index + lPref.Length <= RTFCursor AndAlso IsMatch.Length + IsMatch.Index > RTFCursor Then
          Me.State_SetGroup(lKR, lPref, lKR.CAT, IsMatch.Index)
          Me.oState = EnumDDStates.DROPPED
          Me.State_ReFilter()
          Exit Sub
        End If

        IsMatch = IsMatch.NextMatch()
      Loop

      iISH = iISH + 1
    Next

    doDebug()
  End Sub


  ''' <summary>
  ''' Same two passes as State_ReAssess, but over the unsorted table, with each regex built at call
  ''' time and scanning from the window start to the end of the text. The exact-prefix test here is
  ''' a case-sensitive invariant-culture comparison.
  ''' </summary>
  Protected Overridable Sub State_ReAssess2()
    Me.State_Init()
    Dim CURSORp As Integer = Me.oRTF.SelectionStart
    Dim lKR As dtsIS.HEADMATCHRow


    Dim lPref As String = ""


    ' is highly inefficient, should be optimized by a regex
    For Each lKR In Me.DtsIS1.HEADMATCH.Rows
      lPref = lKR.PREFIX
      If lPref.Length <= Me.oRTF.SelectionStart AndAlso String.Compare(oRTF.Text, Me.oRTF.SelectionStart - lPref.Length, lPref, 0, lPref.Length, False, Globalization.CultureInfo.InvariantCulture) = 0 Then
        Me.State_SetGroup(lKR, lPref, lKR.CAT, Me.oRTF.SelectionStart - lPref.Length)
        Exit Sub
      End If
    Next

    Dim lMin As Integer = Me.oRTF.SelectionStart - 100
    If lMin < 0 Then lMin = 0

    For Each lKR In Me.DtsIS1.HEADMATCH.Rows
      lPref = lKR.PREFIX
      Dim lRegExpr As String = lPref & "[a-zA-Z0-9_]+"
      Dim IsRegExpr As Regex = New Regex(lRegExpr)
      Dim IsMatch As System.Text.RegularExpressions.Match = IsRegExpr.Match(Me.oRTF.Text, lMin) ' only match when cursor like or greater
      Do While IsMatch.Success
        If IsMatch.Index < CURSORp AndAlso IsMatch.Index + lPref.Length <= CURSORp AndAlso IsMatch.Length + IsMatch.Index > CURSORp Then
          Me.State_SetGroup(lKR, lPref, lKR.CAT, IsMatch.Index)
          Me.oState = EnumDDStates.DROPPED
          Me.State_ReFilter()
          Exit Sub
        End If
        IsMatch = IsMatch.NextMatch()
      Loop
    Next

    doDebug()
  End Sub

  ''' <summary>
  ''' −1 means no position recorded yet. It is set to the caret position at the first refilter that
  ''' finds the list empty.
  ''' </summary>
  Private mLastNonZeroFilterCursorPosition As Integer = -1
  Protected oCurrentFilterHeadString As String = Nothing
  Protected oCurrentISINSERTRowFilter As String = ""
  Protected Overridable Sub State_ReFilter(Optional ByVal iDirectEventCall As Boolean = False)

    ' A caret that has moved left of the prefix's end no longer belongs to the group, so the group
    ' is searched for again from scratch.
    If Me.oRTF.SelectionStart - oCurrentStartPos - oCurrentPrefix.Length < 0 Then
      'CursorLeft Current Prefix, reset

      Me.State_ReAssess()
      Exit Sub
    End If
    If Me.Items.Count = 0 AndAlso Me.mLastNonZeroFilterCursorPosition >= 0 Then
      ' Once the list has been empty and the caret has drifted more than 4 characters from where
      ' that was recorded (50 → 55, for example), a direct caret event reassesses instead of
      ' refiltering.
      If Math.Abs(Me.oRTF.SelectionStart - Me.mLastNonZeroFilterCursorPosition) > 4 Then
        If iDirectEventCall Then
          ' must reassess
          Me.State_ReAssess()
          Exit Sub
        End If
      End If
    ElseIf Me.Items.Count = 0 AndAlso Me.mLastNonZeroFilterCursorPosition = -1 Then
      Me.mLastNonZeroFilterCursorPosition = Me.oRTF.SelectionStart
    End If

    'decrease screen flicker
    Me.SuspendLayout()
    Me.BeginUpdate()

    ' Filter text runs from the prefix's end to the caret: start 10, prefix length 2, caret 15 →
    ' Substring(12, 3).
    oCurrentFilterHeadString = Me.oRTF.Text.Substring(Me.oCurrentStartPos + Me.oCurrentPrefix.Length, Me.oRTF.SelectionStart - Me.oCurrentStartPos - Me.oCurrentPrefix.Length)

    Dim lOldFilterString As String = Nothing

    Dim i As Integer

    ' The selected row's FILTERSTRING is remembered so the same entry can be selected again after
    ' the filter changes.
    For i = 0 To Items.Count - 1
      If Me.GetSelected(i) Then
        lOldFilterString = CType(CType(Items(i), DataRowView).Item("FILTERSTRING"), String)
      End If
    Next

    dtvLIST.BeginInit()
    Me.oCurrentISINSERTRowFilter = "CAT = '" & oCurrentCAT & "'"
    If oCurrentFilterHeadString.Length > 0 Then
      ' The characters * and % would act as LIKE wildcards, and [ and ] as its brackets, so a filter
      ' that matches nothing is used instead, as for ?.
      If oCurrentFilterHeadString.IndexOfAny(New Char() {"*"c, "?"c, "%"c, "["c, "]"c}) <> -1 Then
        'Filter string contains wildcards, use noresult
        Me.oCurrentISINSERTRowFilter += " AND FILTERSTRING LIKE 'ABCNOMATCH*'"
      Else
        Me.oCurrentISINSERTRowFilter += " AND FILTERSTRING LIKE '" & oCurrentFilterHeadString.Replace("'", "''") & "*'"
      End If
    End If
    dtvLIST.RowFilter = oCurrentISINSERTRowFilter
    dtvLIST.EndInit()

    DisplayMember = "DISPLAYTEXT"

    Me.ResumeLayout()
    Me.EndUpdate()

    ' The list is hidden whenever the filter leaves no rows.
    Visible = Items.Count > 0
    If TrcIS.TraceInfo Then log.Push("$Set Vis due to count State_refilter " & Items.Count.ToString)

    SelectedIndex = -1

    For i = 0 To Items.Count - 1
      If Not lOldFilterString Is Nothing AndAlso lOldFilterString = CType(CType(Items(i), DataRowView).Row, dtsIS.ISINSERTSRow).FILTERSTRING Then
        Me.SetSelected(i, True)
        Me.SelectedIndex = i
      End If
    Next


    ' Fewer than 8 rows get 16 pixels each (5 rows → 80); otherwise the height is fixed at 160.
    If Me.Visible AndAlso Me.Items.Count < 8 Then 'might get dezign changes later
      Me.Height = Me.Items.Count * 16
    Else
      Me.Height = 160
    End If

    If TrcIS.TraceInfo Then log.Push("State Refilter" & Me.Visible.ToString & " " & Me.oState.ToString)
    Me.dtvLIST.EndInit()

    Me.dtvLIST.EndInit()
    Me.EndUpdate()
    Me.DrawMode = Windows.Forms.DrawMode.Normal
    Me.Invalidate(New Region(New Rectangle(0, 0, Me.Width, Me.Height)), True)
    Me.Invalidate(New Region(New Rectangle(Me.Left, Me.Top, Me.Width, Me.Height)), True)
    Refresh()
    Me.Parent.Refresh()

    Me.doDebug()
  End Sub
  ''' <summary>
  ''' Current group, written only by State_SetGroup; oCurrentStartPos is the index in the text where
  ''' the prefix begins.
  ''' </summary>
  Private oCurrentHEADMATCH As dtsIS.HEADMATCHRow
  Private oCurrentCAT As String = ""
  Private oCurrentPrefix As String = ""
  Private oCurrentStartPos As Integer = -1
  ''' <summary>
  ''' Records the matched prefix, category and start, forgets the empty-list position, clears the
  ''' selection, and filters at once.
  ''' </summary>
  Protected Sub State_SetGroup(ByVal iHeadMatch As dtsIS.HEADMATCHRow, ByVal iPrefix As String, ByVal iCat As String, ByVal iStartPos As Integer)

    Me.oState = EnumDDStates.DROPPED
    Me.oCurrentHEADMATCH = iHeadMatch
    oCurrentCAT = iCat
    oCurrentPrefix = iPrefix
    oCurrentStartPos = iStartPos
    mLastNonZeroFilterCursorPosition = -1

    Me.SelectedIndex = -1
    If Not Items.Count = 0 Then
      If Me.GetSelected(0) Then Me.SetSelected(0, False)
    End If

    Me.State_ReFilter(False)
    Me.doDebug()

  End Sub

  Protected Overridable Sub State_CheckBorderCrossed()

    log.Debug.Assert(Me.oState = EnumDDStates.COLLAPSED, "No information provided", "")

    ' Characters beyond either end of the text count as spaces, which are not delimiters.
    Dim previous As Char = " "c
    Dim after As Char = " "c
    Dim cur As Integer = Me.oRTF.SelectionStart
    If cur > 0 Then previous = Me.oRTF.Text.Chars(cur - 1)
    If cur < Me.oRTF.Text.Length Then after = Me.oRTF.Text.Chars(cur)

    ' The collapsed state is left only when the character before the cursor or the one after it
    ' is a delimiter.
    If ("<>""'.'!" & vbCrLf).IndexOf(previous) >= 0 Or ("<>""'.'!" & vbCrLf).IndexOf(after) >= 0 Then
      Me.State_Reset_Collapsed()
    End If

    Me.doDebug()
  End Sub

  Protected Sub State_Reset_Collapsed()
    Me.oState = EnumDDStates.HIDDEN
    State_ReAssess()
  End Sub
  ''' <summary>
  ''' Resets only the category and state; prefix and start position keep their old values until the
  ''' next State_SetGroup.
  ''' </summary>
  Protected Overridable Sub State_Init()
    Me.oCurrentCAT = ""
    Me.oState = EnumDDStates.HIDDEN
    Me.oLastCursorPos = Me.oRTF.SelectionStart
  End Sub
  Delegate Sub DelegDoPosition()
  Private mInvokeDelegate As System.Delegate
  ''' <summary>
  ''' Handed to oRTF.Invoke by mTimer_Elapsed so that DoPosition runs on the editor's UI thread.
  ''' </summary>
  Private mDelegDoPosition As DelegDoPosition = AddressOf DoPosition
  ''' <summary>
  ''' Set before the Invoke and cleared at the end of DoPosition, so at most one repositioning is
  ''' queued at any time.
  ''' </summary>
  Private mDoPositionPending As Boolean = False
  ''' <summary>
  ''' While False, GetCompletedReplacement returns the cached result for the same row; Tab sets it
  ''' to force recomputation.
  ''' </summary>
  Private mResetCurrentPickString As Boolean = True
  ''' <summary>
  ''' Does nothing unless the caret's pixel position has changed. It shows the list only when the
  ''' caret lies inside the editor on both axes, the state is DROPPED or PICKED, and rows exist; it
  ''' then places the list 20 pixels below the caret's line.
  ''' </summary>
  Protected Sub DoPosition()
    log.Debug.Assert(Not oRTF.InvokeRequired, "req", "")
    log.Debug.Assert(Not Me.InvokeRequired, "req", "")
    Dim lP As Point = Me.oRTF.GetPositionFromCharIndex(Me.oRTF.SelectionStart)


    If lP.X <> mDoPosLastPos.X OrElse lP.Y <> mDoPosLastPos.Y Then
      Me.mDoPosLastPos = lP
      Dim isVisibleXDirection As Boolean = False

      If lP.X > 0 AndAlso lP.X < oRTF.Width Then
        If Not Me.Visible AndAlso (Me.oState = EnumDDStates.DROPPED OrElse Me.oState = EnumDDStates.PICKED) Then
          isVisibleXDirection = True
        End If

      ElseIf Me.Visible Then
        Me.Visible = False
      End If

      If lP.Y > 0 AndAlso lP.Y < oRTF.Height Then
        If Not Me.Visible AndAlso (Me.oState = EnumDDStates.DROPPED OrElse Me.oState = EnumDDStates.PICKED) AndAlso (isVisibleXDirection AndAlso Me.Items.Count > 0) Then
          Me.Visible = True
          Me.Show()
          Me.Parent.Refresh()
          If TrcIS.TraceInfo Then log.Push("$ DoPosition Turn Vis on ")
        End If
      ElseIf Me.Visible Then
        Me.Visible = False
      End If

      Me.Top = Me.oRTF.Top + lP.Y + 20
      Me.Left = Me.oRTF.Left + lP.X

      Me.Refresh()
    End If

    Me.mDoPositionPending = False

  End Sub

  Public oDebugText As System.Windows.Forms.TextBox

  Public Sub DebugText(ByVal iTextBox As System.Windows.Forms.TextBox)
    Me.oDebugText = iTextBox
  End Sub
  ''' <summary>
  ''' Writes the current state, group and filter fields into the attached debug text box, if one is
  ''' set.
  ''' </summary>
  Private Sub doDebug()
    If Not Me.oDebugText Is Nothing Then
      Me.oDebugText.Text = "State=" & System.Enum.GetName(Me.oState.GetType, Me.oState) & vbCrLf & _
      "CAT=" & Me.oCurrentCAT & vbCrLf & _
      "Pref=" & Me.oCurrentPrefix & vbCrLf & _
      "PrefTyped=" & Me.oCurrentPrefixTyped & vbCrLf & _
      "Startpos=" & Me.oCurrentStartPos.ToString & vbCrLf & _
      "SelIndex = " & Me.SelectedIndex & vbCrLf & _
      "RwoFilter = " & Me.oCurrentISINSERTRowFilter & vbCrLf & _
      "filcount = " & Me.Items.Count & vbCrLf & _
      "oCurrFilterHead = " & Me.oCurrentFilterHeadString & vbCrLf
    End If
  End Sub

  ''' <summary>
  ''' Scrolling moves the caret's pixel position, so the list follows it.
  ''' </summary>
  Private Sub oRTF_HScroll(ByVal sender As Object, ByVal e As EventArgs) Handles oRTF.HScroll
    Me.DoPosition()
  End Sub

  Private Sub oRTF_VScroll(ByVal sender As Object, ByVal e As EventArgs) Handles oRTF.VScroll
    Me.DoPosition()
  End Sub

  Private Sub oRTF_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles oRTF.MouseWheel
    Me.DoPosition()
  End Sub

  ''' <summary>
  ''' When checks are switched back on, the list is repositioned to wherever the caret is now.
  ''' </summary>
  Private Sub oRTF_CheckOffChanged(ByVal sender As Object, ByVal e As EventArgs) Handles oRTF.ChecksOffChanged
    If Me.oRTF.ChecksOff Then
      Return
    End If

    oRTF_CursorChanged(Nothing, Nothing)
    Me.DoPosition()
  End Sub

  Private Sub oRTF_CursorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles oRTF.CursorChanged
    If Me.oRTF.ChecksOff Then Return
    Me.DoPosition()
  End Sub

  ''' <summary>
  ''' System.Timers.Timer raises Elapsed on a thread-pool thread, which is why the handler marshals
  ''' through oRTF.Invoke.
  ''' </summary>
  Private WithEvents mTimer As New System.Timers.Timer(300)
  Private mDoPosLastPos As Point

  ''' <summary>
  ''' A hidden list keeps the timer running while DROPPED or PICKED, so DoPosition can show it again
  ''' once the caret scrolls back into view.
  ''' </summary>
  Private Sub WADISDropDown_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
    If Me.Visible Then
      mTimer.Start()
    ElseIf Me.oState <> EnumDDStates.DROPPED AndAlso Me.oState <> EnumDDStates.PICKED Then
      mTimer.Stop()
    End If
  End Sub

  Private Sub mTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles mTimer.Elapsed
    If Not Me.mDoPositionPending Then
      Me.mDoPositionPending = True
      Me.oRTF.Invoke(Me.mDelegDoPosition)
    End If
  End Sub

  Private mLastRow As dtsIS.ISINSERTSRow
  Private mLastCurrentPickString As String

  Private Function GetCompletedReplacement(ByVal iRow As dtsIS.ISINSERTSRow) As String
    If Not Me.mResetCurrentPickString AndAlso iRow Is Me.mLastRow Then
      Return Me.mLastCurrentPickString
    End If
    Me.mLastRow = iRow
    Me.mResetCurrentPickString = False

    If iRow.IsFILTERSTRINGNull() OrElse Not iRow.FILTERSTRING.StartsWith("biwad://") Then
      mLastCurrentPickString = Nothing
      Return Me.mLastCurrentPickString
    End If

    If iRow.FILTERSTRING.StartsWith("biwad://") Then
      Dim args As New ProvideExtendedValueHelpEventArgs(iRow.FILTERSTRING)
      RaiseEvent ProvideExtendedValueHelp(Me, args)

      If args.ResultValues Is Nothing OrElse args.Result = DialogResult.Cancel Then
        Me.mLastCurrentPickString = "<|>#-##-CANCEL-##-##<|>"
        Return Me.mLastCurrentPickString
      End If

      Dim lCurrentPickString As String = iRow.INITIALINSERT
      Dim i As Integer = 1
      Dim RepValue As String

      For Each RepValue In args.ResultValues
        lCurrentPickString = lCurrentPickString.Replace("$" & i.ToString, RepValue)
        i += 1
      Next
      Me.mLastCurrentPickString = lCurrentPickString
      Return lCurrentPickString
    End If

    Return Nothing
  End Function

  ''' <summary>
  ''' Event payload: URN holds the row's FILTERSTRING, and the handler writes the dialog outcome and
  ''' the replacement values.
  ''' </summary>
  Public Class ProvideExtendedValueHelpEventArgs
    Public URN As String
    Public Result As DialogResult
    Public ResultValues As String()

    Friend Sub New(ByVal iURN As String)
      Me.URN = iURN
    End Sub
  End Class
  Public Event ProvideExtendedValueHelp(ByVal e As Object, ByVal eArgs As ProvideExtendedValueHelpEventArgs)
End Class
