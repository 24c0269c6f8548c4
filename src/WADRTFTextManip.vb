' Removes or inserts a range in a wrapped RichTextBox while keeping the user's selection on the
' same characters, then raises TextManipulated describing the change. Each method saves the
' selection, edits by replacing SelectedText, then restores, shifts or trims the saved selection
' by how it overlaps the edited range.
Option Strict On
Imports com.sap.bi.et.common

Public Class WADRTFTextManip

    Private mRTF As RichTextBox
    Sub New(ByVal iRTF As RichTextBox)
        mRTF = iRTF
    End Sub

    Sub Remove(ByVal iStart As Integer, ByVal iLength As Integer)
        Dim lOrigStart As Integer = -1
        Dim lOrigLength As Integer = -1

        ' A zero-length removal changes nothing and raises no event.
        If iLength = 0 Then Return

        lOrigStart = mRTF.SelectionStart
        lOrigLength = mRTF.SelectionLength

        mRTF.SelectionStart = iStart
        mRTF.SelectionLength = iLength
        mRTF.SelectedText = ""

        If lOrigStart + lOrigLength < iStart Then
            mRTF.SelectionStart = lOrigStart
            mRTF.SelectionLength = lOrigLength
        ElseIf lOrigStart >= iStart + iLength Then
            ' The selection lies wholly after the removed range, so it moves left; e.g. start 10,
            ' removing 2 characters at 5 gives start 8.
            mRTF.SelectionStart = lOrigStart - (iLength)
            mRTF.SelectionLength = lOrigLength
        ElseIf lOrigStart <= iStart AndAlso lOrigStart + lOrigLength >= iStart + iLength Then
            ' The selection covers the removed range and shrinks by its length; e.g. start 2
            ' length 10, removing 3 at 4 gives length 7.
            mRTF.SelectionStart = lOrigStart
            mRTF.SelectionLength = lOrigLength - (iLength)
        ElseIf lOrigStart >= iStart AndAlso lOrigStart + lOrigLength <= iStart + iLength Then
            ' The selection lies inside the removed range, so it collapses to a caret at iStart.
            mRTF.SelectionStart = iStart
            mRTF.SelectionLength = 0
        ElseIf lOrigStart <= iStart Then
            ' The selection starts before and ends inside the removed range; e.g. start 2 length
            ' 5, removing 4 at 5 keeps length 3.
            mRTF.SelectionStart = lOrigStart
            mRTF.SelectionLength = iStart - lOrigStart
        ElseIf lOrigStart >= iStart AndAlso lOrigStart < iStart + iLength AndAlso lOrigStart + lOrigLength > iStart + iLength Then
            ' The selection starts inside and ends past the removed range, so only its tail
            ' survives; e.g. start 6 length 6, removing 4 at 5 gives start 5 length 3.
            mRTF.SelectionStart = iStart
            mRTF.SelectionLength = lOrigStart + lOrigLength - iStart - iLength
        Else
            'dummy - just to remove the compiler warnings.
            mRTF.SelectionStart = lOrigStart
            mRTF.SelectionLength = lOrigLength
            appl.Log.Debug.Assert(False, "THIS CANNOT HAPPEN", "")
        End If

        RaiseEvent TextManipulated(Me.mRTF, New WADRTFTextManipEventArgs(WADRTFTextManipEventArgs.ENUMTextManipOperationType.REMOVE, iStart, iLength))
    End Sub

    Event TextManipulated(Sender As Object, iArgs As WADRTFTextManipEventArgs)
    Sub Insert(ByVal iStart As Integer, ByVal iString As String)
        ' Null or empty text returns before any change, so no event is raised.
        If iString Is Nothing OrElse iString.Length = 0 Then Return
        Dim lLength As Integer = iString.Length

        Dim lOrigStart As Integer = -1
        Dim lOrigLength As Integer = -1

        If lLength = 0 Then Return

        lOrigStart = mRTF.SelectionStart
        lOrigLength = mRTF.SelectionLength

        mRTF.SelectionStart = iStart
        mRTF.SelectionLength = 0
        mRTF.SelectedText = iString

        If lOrigStart + lOrigLength < iStart Then
            mRTF.SelectionStart = lOrigStart
            mRTF.SelectionLength = lOrigLength
        ElseIf lOrigStart >= iStart Then
            ' Inserting at or before the selection start pushes it right; e.g. start 10, inserting
            ' 4 characters at 10 gives start 14.
            mRTF.SelectionStart = lOrigStart + lLength
            mRTF.SelectionLength = lOrigLength
        ElseIf lOrigStart <= iStart AndAlso lOrigStart + lOrigLength >= iStart Then
            ' The insertion falls strictly inside the selection, which grows to include the new
            ' text.
            mRTF.SelectionStart = lOrigStart
            mRTF.SelectionLength = lOrigLength + lLength
        Else
            'dummy - just to remove the compiler warnings.
            mRTF.SelectionStart = lOrigStart
            mRTF.SelectionLength = lOrigLength
            appl.Log.Debug.Assert(False, "THIS CANNOT HAPPEN", "")
        End If

        RaiseEvent TextManipulated(Me.mRTF, New WADRTFTextManipEventArgs(WADRTFTextManipEventArgs.ENUMTextManipOperationType.INSERT, iStart, lLength))
    End Sub

    Public Class WADRTFTextManipEventArgs
        Public Operation As ENUMTextManipOperationType
        Public StartPos As Integer
        Public Length As Integer

        Friend Sub New(ByVal iOperation As ENUMTextManipOperationType, ByVal iStartPos As Integer, ByVal iLength As Integer)
            Me.Operation = iOperation
            Me.StartPos = iStartPos
            Me.Length = iLength
        End Sub
        Public Enum ENUMTextManipOperationType
            REMOVE = 0
            INSERT = 1
            ALTERED = 2
        End Enum
    End Class

End Class
