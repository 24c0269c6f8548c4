Imports com.sap.bi.et.common
Imports com.sap.bi.et.wad.RTFIsRegEx
Imports System.Text.RegularExpressions



''' <summary>
''' State is shared, so RTF must be assigned before NextTab is called.
''' </summary>
Public Class WADTextTabber
    Public Shared RTF As RichTextBox
    Friend Shared sfLastTabDetailString As String = ""

    Friend Shared Sub NextTab()
        'assuming that RTF has the correct text to deal with 
        'At the risk of running outside of the region in which FieldsRE and
        'IEMockVariablesRE run, we minimize the section within which we run 
        'the regexes up to the last < before the cursor, or to the beginning
        'of the current paragraph, whichever happens later.
        Dim lFindStartPos As Integer = RTF.Text.Substring(0, RTF.SelectionStart).LastIndexOf("<")
        ' With no "<" before the caret, the search starts at the beginning of the text.
        If lFindStartPos = -1 Then
            lFindStartPos = 0
        End If

        ' A caret at the very end of the text wraps back to position 0.
        Dim lStartPos As Integer = RTF.SelectionStart

        'Check if we are at the end of the text...
        If (lStartPos = RTF.Text.Length) Then
            'and if we are then rewind to the beginning....
            RTF.SelectionStart = 0
            RTF.SelectionLength = 0
            lStartPos = 0
            lFindStartPos = 0
        End If

        If lFindStartPos >= 0 Then
            For Each lRE As Regex In ArrayTextTabberRE
                Try
                    Dim lMatch As Match = lRE.Match(RTF.Text, lFindStartPos)

                    ' Only matches starting at or before the caret are examined, and only those
                    ' containing the caret can move it.
                    While lMatch.Success AndAlso lMatch.Index <= lStartPos
                        If ((lMatch.Index <= lStartPos) And (lMatch.Length + lMatch.Index > lStartPos)) Then
                            Dim lGroupCount As Integer = 0
                            Dim lG As Group
                            For Each lG In lMatch.Groups
                                ' Group 0 starts at the match index, which is never past the
                                ' caret, so the first later starting capture group wins.
                                If lG.Index > lStartPos Then
                                    ' Records which regex, match and group decided the jump.
                                    sfLastTabDetailString = "RE#=" & Array.IndexOf(ArrayTextTabberRE, lRE).ToString & _
                                     ";REValue=" & lMatch.Value & _
                                     ";G#=" & lGroupCount.ToString & _
                                     ";GIndex=" & lG.Index.ToString & _
                                     ";GValue=" & lG.Value
                                    RTF.SelectionStart = lG.Index
                                    Return
                                End If
                                lGroupCount = lGroupCount + 1
                            Next
                        End If
                        ' Resuming one past the previous match start lets overlapping matches be
                        ' found.
                        lMatch = lRE.Match(RTF.Text, lMatch.Index + 1)
                    End While

                Catch lE As Exception
                    ' A failing regex is skipped, and the next one in the array is tried.
                    appl.Log.Debug.Assert(False, "bad regex?", "")
                End Try
            Next
        End If


        'If we get here then maybe we are in the kind of text we don't know how to tab forward in,
        'or maybe we are at the end of the text...
        '  simply move forward by one to start with.
        '  This solution seems brutal, but will work in most cases...
        sfLastTabDetailString = "Inc by one"
        ' With no field found, the caret advances one character, so after a wrap it lands at 1.
        RTF.SelectionStart = lStartPos + 1
    End Sub

    Friend Shared ArrayTextTabberRE As System.Array


    ''' <summary>
    ''' The regexes are loaded once, before the first use of the class.
    ''' </summary>
    Shared Sub New()
        InitializeTabRegEx()
    End Sub


    ' This is the set of REs articulating the various field formats that the
    ' tab is jumping between. Set up in an incremental style, so that as lRE
    ' steps through ArrayTextTabberRE, the start of the field returned by
    ' the latest regex will be equal or greater to that returned by the
    ' previous one. This is used to ensure that we always jump to the field
    ' closest in the field in question.
    Private Shared Sub InitializeTabRegEx()
        ArrayTextTabberRE = WADRTFIsRegExLoader.WADTextTabberRE()
    End Sub
End Class
