' Stand-in for the outside library com.sap.bi.et.wad.ui.Controls: a text box and a check box
' that keep their value in the current user's registry once RegGetValue has named the key.
Imports Microsoft.Win32
Imports com.sap.bi.et.common.BExControls

Namespace com.sap.bi.et.wad.ui.Controls
    Friend Class RegStore
        Friend Shared Function Read(ByVal iAppKey As String, ByVal iValueKey As String) As Object
            Using lKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\" & iAppKey)
                If lKey Is Nothing Then Return Nothing
                Return lKey.GetValue(iValueKey)
            End Using
        End Function

        Friend Shared Sub Write(ByVal iAppKey As String, ByVal iValueKey As String, ByVal iValue As String)
            If String.IsNullOrEmpty(iAppKey) OrElse String.IsNullOrEmpty(iValueKey) Then Return
            Using lKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\" & iAppKey)
                lKey.SetValue(iValueKey, iValue)
            End Using
        End Sub
    End Class

    Public Class BExBCHistoryTextBox2
        Inherits System.Windows.Forms.TextBox

        Public Property InitReg As String
        Public Property RegKeyAppKey As String
        Public Property RegKeyValueKey As String
        Public Property RegMode As BExControlsConst.EnumRegMode
        Public Property RestrictionMode As IBExBCRestriction.BExBCRestrictionMode

        ''' <summary>Names the key the value is kept under and restores the value kept there.</summary>
        Public Sub RegGetValue(ByVal iAppKey As String, ByVal iValueKey As String, ByVal iMode As BExControlsConst.EnumRegMode)
            RegKeyAppKey = iAppKey
            RegKeyValueKey = iValueKey
            RegMode = iMode
            Dim lValue As Object = RegStore.Read(iAppKey, iValueKey)
            If lValue IsNot Nothing Then Text = CStr(lValue)
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            RegStore.Write(RegKeyAppKey, RegKeyValueKey, Text)
            MyBase.OnTextChanged(e)
        End Sub
    End Class

    Public Class BExBCCheckBox
        Inherits System.Windows.Forms.CheckBox

        Public Property InitReg As String
        Public Property RegKeyAppKey As String
        Public Property RegKeyValueKey As String
        Public Property RegMode As BExControlsConst.EnumRegMode

        Public Sub RegGetValue(ByVal iAppKey As String, ByVal iValueKey As String, ByVal iMode As BExControlsConst.EnumRegMode)
            RegKeyAppKey = iAppKey
            RegKeyValueKey = iValueKey
            RegMode = iMode
            Dim lValue As Object = RegStore.Read(iAppKey, iValueKey)
            If lValue IsNot Nothing Then Checked = CBool(lValue)
        End Sub

        Protected Overrides Sub OnCheckedChanged(ByVal e As EventArgs)
            RegStore.Write(RegKeyAppKey, RegKeyValueKey, Checked.ToString)
            MyBase.OnCheckedChanged(e)
        End Sub
    End Class
End Namespace
