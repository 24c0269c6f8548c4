Public Class DropDownTests
    <Fact>
    Public Sub TypingAPrefixDropsTheListOfItsCategory()
        UI.Run(Sub()
                   Using f As New EditorForm("text ")
                       f.Editor.SelectionStart = f.Editor.TextLength
                       f.Type("<bi:")
                       Assert.True(WaitFor(Function() f.DropDown.Visible))
                       Assert.Equal({"item", "param"}, f.ListTexts())
                   End Using
               End Sub)
    End Sub
End Class
