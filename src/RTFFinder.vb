' Finds and replaces text in a WADRTFISEditor using .NET regular expressions, and escapes plain
' search strings so they match literally. Changing a search option through its property rebuilds
' the forward Regex in mRegEX. Each backward search builds its own RightToLeft copy instead.
' mLastFoundFwd and mLastFoundBwd carry the start and end of the last match from one call to the
' next: -2 means start at the caret and -1 means wrap around. Replace acts only after a find has
' left a successful match in mMatch, and otherwise it runs that find first. Progress and errors
' reach the UI through FindStateChanged.
Option Strict On
Option Explicit On

Imports System.Text.RegularExpressions
Imports com.sap.bi.et.common.appl

Public Class RTFFinder

	Friend RTF As WADRTFISEditor

	Public Sub New(ByVal iRTF As WADRTFISEditor)
		RTF = iRTF
	End Sub

#Region "FindParameters"
	Private mSearch As String = ""
	Private mReplace As String = ""
	''' <summary>
	''' While this is True, property setters store new values but mRegEX keeps the pattern built
	''' before.
	''' </summary>
	Friend fNoUpdate As Boolean = False

	''' <summary>
	''' Assigning this public field directly, or mWordOnly, skips ReSetPatterns, so mRegEX is not
	''' rebuilt until another option changes.
	''' </summary>
	Public mDirectionBackwards As Boolean = False

	Private mRegExSearch As Boolean = False
	Private mRegExReplace As Boolean = False
	Private mMatchCase As Boolean = False
	Friend mWordOnly As Boolean = False
	Protected oMode As EnumFinderMode

	Friend Property sSearch() As String
		Get
			Return mSearch
		End Get
		Set(ByVal iSet As String)
			' The text and direction setters rebuild only on a real change, while the RegEx and
			' MatchCase setters rebuild on every assignment.
			If iSet <> mSearch Then
				mSearch = iSet
				ReSetPatterns()
			End If
		End Set
	End Property
	Friend Property sReplace() As String
		Get
			Return mReplace
		End Get
		Set(ByVal iSet As String)
			If iSet <> mReplace Then
				mReplace = iSet
				ReSetPatterns()
			End If
		End Set
	End Property
	Friend Property DirectionBackwards() As Boolean
		Get
			Return mDirectionBackwards
		End Get
		Set(ByVal iSet As Boolean)
			If iSet <> mDirectionBackwards Then
				mDirectionBackwards = iSet
				ReSetPatterns()
			End If
		End Set
	End Property
	Friend Property RegExSearch() As Boolean
		Get
			Return mRegExSearch
		End Get
		Set(ByVal iSet As Boolean)
			mRegExSearch = iSet
			ReSetPatterns()
		End Set
	End Property
	Friend Property RegExReplace() As Boolean
		Get
			Return mRegExReplace
		End Get
		Set(ByVal iSet As Boolean)
			mRegExReplace = iSet
			ReSetPatterns()
		End Set
	End Property
	Friend Property MatchCase() As Boolean
		Get
			Return mMatchCase
		End Get
		Set(ByVal iSet As Boolean)
			mMatchCase = iSet
			ReSetPatterns()
		End Set
	End Property
	Friend Property WordOnly() As Boolean
		Get
			Return mWordOnly
		End Get
		Set(ByVal iSet As Boolean)
			If iSet <> mWordOnly Then
				mWordOnly = iSet
				ReSetPatterns()
			End If
		End Set
	End Property
#End Region

	Public Enum EnumFinderMode
		Search = 1
		Replace = 2
		ReplaceRegEx = 3
	End Enum

	''' <summary>
	''' FindStateChanged carries a state, a message to show and, for BadRegEx, the exception thrown
	''' by the Regex class.
	''' </summary>
	Public Event FindStateChanged(ByVal Findstate As EnumFindState, ByVal eMsg As String, ByVal e As System.Exception)
	Friend Event ModeChanged(ByVal Mode As EnumFinderMode)
	Public Event ReplacedAll(ByVal iNo As Integer)

	Public Property Mode() As EnumFinderMode
		Get
			Return oMode
		End Get
		Set(ByVal iSet As EnumFinderMode)
			If iSet <> oMode Then
				oMode = iSet
				' The pattern is rebuilt before ModeChanged is raised, so handlers see the new
				' mode's Regex in place.
				ReSetPatterns()
				RaiseEvent ModeChanged(oMode)
			End If
		End Set
	End Property

	Private Sub ReSetPatterns()
		If Not fNoUpdate Then
			mRegEX = MakeRegEx()
		End If
	End Sub

	''' <summary>
	''' Rebuilds the pattern and sets both positions to the sentinel, so the next find in either
	''' direction starts from the current selection.
	''' </summary>
	Private Sub ResetPatternsAndPosition()
		ReSetPatterns()

		mLastFoundFwd = cFoundPosStartAtCurrentPosition
		mLastFoundBwd = cFoundPosStartAtCurrentPosition
	End Sub

	''' <summary>
	''' Returns Nothing for an empty search or an invalid pattern, and raises the matching state.
	''' FindNextForward, FindNextBackward and ReplaceAll then do nothing.
	''' </summary>
	Private Function MakeRegEx(Optional ByVal iRTL As Boolean = False) As Regex
		If mSearch.Length = 0 Then
			RaiseEvent FindStateChanged(EnumFindState.EmptySearchString, RTFFindReplace.WADText("F15", "Search String must contain at least one character"), Nothing)
			Return Nothing
		Else
			RaiseEvent FindStateChanged(EnumFindState.ClearErr, "...", Nothing)
		End If
		If mRegExSearch Then
			mSearchRE = mSearch
		Else
			If mWordOnly Then
				' No word character may stand on either side; the start and end of the text count too.
				mSearchRE = "(?<!\w)" & Regex.Escape(mSearch).Trim & "(?!\w)"
			Else
				mSearchRE = Regex.Escape(mSearch)
			End If
		End If
		' RightToLeft is added only for backward searches.
		If mMatchCase Then
			mREOpt = If(iRTL, RegexOptions.RightToLeft, RegexOptions.None)
		Else
			mREOpt = RegexOptions.IgnoreCase Or If(iRTL, RegexOptions.RightToLeft, RegexOptions.None)
		End If
		Try
			' Only a pattern typed in RegExSearch mode can fail here, because escaped text is
			' always a valid pattern.
			Return New Regex(mSearchRE, mREOpt)
		Catch vE As ArgumentException
			RaiseEvent FindStateChanged(EnumFindState.BadRegEx, RTFFindReplace.WADText("F19", "Bad Regular Expression"), vE)
		End Try
		Return Nothing
	End Function

	Private mSearchRE As String
	Private mREOpt As RegexOptions = RegexOptions.None
	Private mStartCycle As Integer


#Region "FindNext"
	''' <summary>
	''' Sentinel for the current selection; -1 marks a failed search, after which forward searches
	''' restart at 0.
	''' </summary>
	Private Const cFoundPosStartAtCurrentPosition As Integer = -2
	Private mLastFoundFwd As Integer = cFoundPosStartAtCurrentPosition
	Private mLastFoundBwd As Integer = cFoundPosStartAtCurrentPosition

	Private mRegEX As Regex = Nothing
	Private mMatch As Match = Nothing

	Public Sub FindNextForward()
		If mRegEX Is Nothing Then
			Exit Sub
		End If
		Dim vPos As Integer = -1
		' After a match at index 5, the next search starts at 6, so the same match is not found
		' again.
		If mLastFoundFwd = -1 Or mLastFoundFwd > RTF.Text.Length Then
			vPos = 0
		ElseIf mLastFoundFwd = cFoundPosStartAtCurrentPosition Then
			vPos = RTF.SelectionStart
		Else
			vPos = mLastFoundFwd + 1
		End If
		If vPos < 0 Or vPos >= RTF.Text.Length Then
			vPos = 0
		End If

		mMatch = mRegEX.Match(RTF.Text, vPos)
		If Not mMatch.Success Then
			' -1 makes the next forward search wrap to the start of the text.
			mLastFoundFwd = -1
			mLastFoundBwd = RTF.TextLength
			RaiseEvent FindStateChanged(EnumFindState.NotFoundForward, cTxtNoMoreOccurrencesFound, Nothing)
		Else
			mLastFoundFwd = mMatch.Index
			mLastFoundBwd = mMatch.Index + mMatch.Length
			RTF.SelectionStart = mLastFoundFwd
			RTF.SelectionLength = mMatch.Length
			RTF.Focus()
			Dim L, C As Integer
			CalcLine(mMatch.Index, RTF.Text, L, C)
			RaiseEvent FindStateChanged(EnumFindState.NextMatch, "Line:" & L.ToString() & " Pos:" & C.ToString(), Nothing)
		End If


	End Sub

	''' <summary>
	''' Counts line feeds before iPos to get 1-based line and column. For "ab" &amp; vbLf &amp; "cd"
	''' with iPos 4, one line feed lies before it, so vP is 3, the line is 2 and the column is 4 - 3
	''' + 1 = 2.
	''' </summary>
	Private Sub CalcLine(ByVal iPos As Integer, ByVal iString As String, ByRef eLine As Integer, ByRef ePos As Integer)
		Dim vP As Integer = 0
		eLine = 1
		Do While iString.IndexOf(vbLf, vP) >= 0 AndAlso iString.IndexOf(vbLf, vP) < iPos
			vP = iString.IndexOf(vbLf, vP) + 1
			eLine += 1
		Loop
		ePos = iPos - vP + 1
	End Sub

	Private ReadOnly Property cTxtNoMoreOccurrencesFound() As String
		Get
			Return RTFFindReplace.cTxtNoMoreOccurrencesFound
		End Get
	End Property

	Public Sub FindNextBackward()
		Dim vPos As Integer = -1
		If mLastFoundBwd = -1 Or mLastFoundBwd > RTF.Text.Length Then
			vPos = RTF.Text.Length
		ElseIf mLastFoundFwd = cFoundPosStartAtCurrentPosition Then
			Log.Debug.Assert(mLastFoundFwd = mLastFoundBwd, "No information provided", "")
			If RTF.SelectionStart > 0 Then
				If Not mRegExSearch Then
					' A RightToLeft match must end at or before its start position. Adding the
					' search length lets a literal match that begins at the caret be found.
					vPos = RTF.SelectionStart + sSearch.Length
				Else
					vPos = RTF.SelectionStart
				End If
			Else
				vPos = RTF.Text.Length
			End If
		Else
			' The match end minus one keeps the previous match, which ends there, out of reach.
			vPos = mLastFoundBwd - 1
		End If
		If vPos < 0 Or vPos >= RTF.Text.Length Then
			vPos = RTF.Text.Length
		End If

		' mRegEX stays a forward pattern. A RightToLeft Regex is built here on each call, and this
		' also raises ClearErr or EmptySearchString again.
		Dim vRegEx As Regex = MakeRegEx(True)
		If Not (vRegEx Is Nothing) Then

			mMatch = vRegEx.Match(RTF.Text, vPos)
			If Not mMatch.Success Then
				mLastFoundFwd = -1
				mLastFoundBwd = RTF.TextLength
				RaiseEvent FindStateChanged(EnumFindState.NotFoundBackward, cTxtNoMoreOccurrencesFound, Nothing)
			Else
				mLastFoundFwd = mMatch.Index
				mLastFoundBwd = mMatch.Index + mMatch.Length
				RTF.SelectionStart = mLastFoundFwd
				RTF.SelectionLength = mMatch.Length
				RTF.Focus()
				Dim L, C As Integer
				CalcLine(mMatch.Index, RTF.Text, L, C)
				RaiseEvent FindStateChanged(EnumFindState.NextMatch, "Line:" & L.ToString() & " Pos:" & C.ToString(), Nothing)
			End If
		End If


	End Sub

	''' <summary>
	''' The Xor flips the stored direction when iReverse is True. With DirectionBackwards True and
	''' iReverse True, the search goes forward.
	''' </summary>
	Public Sub F3(Optional ByVal iReverse As Boolean = False)
		If DirectionBackwards Xor iReverse Then
			FindNextBackward()
		Else
			FindNextForward()
		End If

	End Sub

	Friend Sub FindNextCurrentDirection()
		If mDirectionBackwards Then
			FindNextBackward()
		Else
			FindNextForward()
		End If
	End Sub
#End Region

#Region "Replace"
	Public Enum EnumFindState
		''' <summary>No match not Occured (We are already passed all)</summary>
		NotFoundBackward = -2
		''' <summary>No match not Occured</summary>
		NotFoundForward = -1

		NotFound = 0
		''' <summary>space for further none returning values</summary>
		EndOfRegion = 1
		NextMatch = 2

		ReplacedAll = 3

		BadRegEx = 4
		EmptySearchString = 5
		ClearErr = 6
	End Enum

	Public Sub Replace()
		' When there is no successful match, or the position was reset to the caret, this only
		' performs a find, so the user sees what would be replaced before anything changes.
		If Not (Not mMatch Is Nothing AndAlso mMatch.Success AndAlso mLastFoundFwd <> cFoundPosStartAtCurrentPosition) Then
			FindNextCurrentDirection()
			Exit Sub
		End If
		Dim vReplace As String = ContructReplaceString()

		RTF.TextManip.Remove(mMatch.Index, mMatch.Length)
		RTF.TextManip.Insert(mMatch.Index, vReplace)

		' For a match at 10 replaced by "abcd", this gives 13, so the next forward search starts
		' at 14, just past the new text. mMatch still describes the old text, but only its Index
		' is read here.
		mLastFoundFwd = mMatch.Index + vReplace.Length - 1
		mLastFoundBwd = mMatch.Index
		RTF.SelectionStart = mMatch.Index
		RTF.SelectionLength = vReplace.Length

		FindNextCurrentDirection()

	End Sub

	Public Sub ReplaceAll()
		If Not mRegEX Is Nothing Then
			' ReplaceAll always walks forward through the text with mRegEX, so the direction is
			' saved here and restored on both exit paths.
			RTF.ChecksOff = True
			Dim vOrgDirection As Boolean = DirectionBackwards
			DirectionBackwards = False

			Dim noReplacements As Integer = 0
			mLastFoundFwd = -1
			Dim iCycle As Integer = 0

			mMatch = mRegEX.Match(RTF.Text, iCycle)
			While mMatch.Success AndAlso iCycle < RTF.Text.Length

				Dim vReplace As String = ContructReplaceString()

				RTF.TextManip.Remove(mMatch.Index, mMatch.Length)
				RTF.TextManip.Insert(mMatch.Index, vReplace)

				' The next search begins right after the inserted text, so replacement text is not
				' searched again; after an empty match it begins one character on.
				iCycle = mMatch.Index + vReplace.Length
				mLastFoundFwd = mMatch.Index
				mLastFoundBwd = mMatch.Index + vReplace.Length

				noReplacements += 1

				' For "aaa" with "a" replaced by "bb", the matches fall at 0, 2 and 4, and the
				' text becomes "bbbbbb" after three replacements. Min keeps the start within the
				' current length.
				mMatch = mRegEX.Match(RTF.Text, Math.Min(iCycle + If(mMatch.Length = 0, 1, 0), RTF.Text.Length))
			End While
			If noReplacements = 0 Then
				RaiseEvent FindStateChanged(EnumFindState.NotFound, RTFFindReplace.WADText("F18", "No occurrences found"), Nothing)
				RTF.ChecksOff = False
				DirectionBackwards = vOrgDirection
				Exit Sub
			ElseIf noReplacements > 0 Then
				RaiseEvent ReplacedAll(noReplacements)
			End If
			RTF.ChecksOff = False
			DirectionBackwards = vOrgDirection

			' Leaving both positions at the sentinel makes the following find, or a single
			' Replace, start again from the selection.
			mLastFoundFwd = cFoundPosStartAtCurrentPosition
			mLastFoundBwd = cFoundPosStartAtCurrentPosition

		End If

	End Sub

	Private Function ContructReplaceString() As String
		Dim vReplace As String
		If mRegExReplace Then
			' A replacement that cannot be built leaves the text as it is, so the match is kept.
			Dim vCS As String = RTF.Text
			Try
				' Replaces only the first match at or after mMatch.Index in a copy of the whole
				' text, so group references such as $1 expand in context.
				vCS = mRegEX.Replace(RTF.Text, mReplace, 1, mMatch.Index)
			Catch vE As ArgumentException
				RaiseEvent FindStateChanged(EnumFindState.BadRegEx, RTFFindReplace.WADText("F19", "Bad Regular Expression (Result)"), vE)
			End Try
			' The replacement is taken from the length change. For "x12y" with "(\d)(\d)" and
			' "$2$1", the result is "x21y", and 0 + 2 characters from index 1 give "21".
			vReplace = vCS.Substring(mMatch.Index, vCS.Length - RTF.Text.Length + mMatch.Length)
		Else
			' Without RegExReplace, the text is inserted literally, and $ sequences are not
			' expanded.
			vReplace = mReplace
		End If
		Return vReplace
	End Function
#End Region
End Class
