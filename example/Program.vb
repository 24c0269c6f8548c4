''' <summary>
''' The library's example: an editor with intellisense from the shipped data file, the caret
''' panel below it, value help for the biwad:// rows and an Edit menu.
''' </summary>
Public Class Program
    Inherits Form

    ''' <summary>
    ''' The menu lambdas below read this field only when clicked, and it is created before the
    ''' constructor body runs, so they always find the editor.
    ''' </summary>
    Private ReadOnly mEditor As New WADRTFISEditor

    Public Shared Sub Main()
        Application.Run(New Program)
    End Sub

    Public Sub New()
        Text = "RTF Intellisense example"
        ClientSize = New Size(640, 400)
        Dim lEdit As New ToolStripMenuItem("&Edit")
        lEdit.DropDownItems.Add("Cu&t", Nothing, Sub() mEditor.ExecuteCut())
        lEdit.DropDownItems.Add("&Copy", Nothing, Sub() mEditor.ExecuteCopy())
        lEdit.DropDownItems.Add("&Paste", Nothing, Sub() mEditor.ExecutePaste())
        lEdit.DropDownItems.Add("&Delete", Nothing, Sub() mEditor.ExecuteDelete())
        Dim lMenu As New MenuStrip
        lMenu.Items.Add(lEdit)
        ' The Fill editor is added first because docking lays out the last-added controls first:
        ' the menu takes the top, the panel the bottom, and the editor the space left.
        mEditor.Dock = DockStyle.Fill
        WADRTFTextPosPanel.DefInstance.Dock = DockStyle.Bottom
        Controls.Add(mEditor)
        Controls.Add(WADRTFTextPosPanel.DefInstance)
        Controls.Add(lMenu)
        MainMenuStrip = lMenu
        mEditor.InitDTSIntellisense(, "dtsIS.xml")
        ' The event is shared, so this handler answers value help for every editor, not only
        ' mEditor.
        AddHandler WADRTFISEditor.ProvideExtendedValueHelp, AddressOf OnProvideExtendedValueHelp
    End Sub

    Private Sub OnProvideExtendedValueHelp(ByVal iRTF As Object, ByVal iArgs As WADISDropDown.ProvideExtendedValueHelpEventArgs)
        ' InputBox gives an empty string both on Cancel and on an empty entry, and both end as
        ' Cancel; values are not trimmed, so "a, b" gives "a" and " b".
        Dim lValues As String = InputBox("Values for " & iArgs.URN & ", separated by commas:", "Value help")
        If lValues = "" Then
            iArgs.Result = DialogResult.Cancel
        Else
            iArgs.Result = DialogResult.OK
            iArgs.ResultValues = lValues.Split(","c)
        End If
    End Sub
End Class
