''' <summary>
''' Checks the shared text-position panel, which after its timer shows the caret of whichever editor
''' last moved it. It formats line and column through its mask, adds a marker in IS-state mode, and
''' holds its text while the editor's checks are off.
''' </summary>
Public Class PanelTests
    <Fact>
    Public Sub ThePanelShowsTheCaretOfEachEditorAfterItsTimer()
        UI.Run(Sub()
                   Using f As New EditorForm("ab" & vbLf & "cdef")
                       Dim lPanel As WADRTFTextPosPanel = WADRTFTextPosPanel.DefInstance
                       Dim lOther As New WADRTFISEditor With {.Top = 410, .Height = 30}
                       f.Controls.Add(lOther)
                       ' The second editor loads its intellisense from the XML file rather than
                       ' from a table set.
                       lOther.InitDTSIntellisense(, "dtsIS.xml")
                       f.Editor.SelectionStart = 5
                       Assert.True(WaitFor(Function() lPanel.Text = "Ln 2 Col 3"))
                       lOther.Text = "xyz"
                       lOther.SelectionStart = 1
                       Assert.True(WaitFor(Function() lPanel.Text = "Ln 1 Col 2"))
                       Try
                           ' &1 and &2 in the mask take the line and the column.
                           lPanel.Mask = "L&1 C&2"
                           f.Editor.SelectionStart = 0
                           Assert.True(WaitFor(Function() lPanel.Text = "L1 C1"))
                           ' A mask without both placeholders is refused.
                           lPanel.Mask = "Line &1"
                           lPanel.StatusBarMode = WADRTFTextPosPanel.StatusBarModes.ShowISState
                           f.Keys.SimulKeyPress(Keys.F2)
                           f.Editor.SelectionStart = 1
                           Assert.True(WaitFor(Function() lPanel.Text = "Ln 1 Col 2*"))
                           f.Editor.ChecksOff = True
                           f.Editor.SelectionStart = 4
                           Pump(400)
                           ' With checks off, moving the caret leaves the panel showing the
                           ' earlier text.
                           Assert.Equal("Ln 1 Col 2*", lPanel.Text)
                       Finally
                           ' The panel is one shared instance, so its mode is set back for later
                           ' tests.
                           lPanel.StatusBarMode = WADRTFTextPosPanel.StatusBarModes.Standard
                       End Try
                   End Using
               End Sub)
    End Sub
End Class
