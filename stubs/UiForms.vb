' Stand-in for the outside library com.sap.bi.et.wad.ui.Forms: the System.Windows.Forms
' classes of the same names; Button also takes the properties its designer code sets.
Namespace com.sap.bi.et.wad.ui.Forms
    Public Class RichTextBox : Inherits System.Windows.Forms.RichTextBox : End Class
    Public Class TextBox : Inherits System.Windows.Forms.TextBox : End Class
    Public Class ListBox : Inherits System.Windows.Forms.ListBox : End Class
    Public Class Form : Inherits System.Windows.Forms.Form : End Class
    Public Class Label : Inherits System.Windows.Forms.Label : End Class
    Public Class RadioButton : Inherits System.Windows.Forms.RadioButton : End Class
    Public Class GroupBox : Inherits System.Windows.Forms.GroupBox : End Class
    Public Class StatusBar : Inherits System.Windows.Forms.StatusBar : End Class
    Public Class StatusBarPanel : Inherits System.Windows.Forms.StatusBarPanel : End Class
    Public Class Timer : Inherits System.Windows.Forms.Timer : End Class

    Public Class Button
        Inherits System.Windows.Forms.Button

        Public Property Appearance As Syncfusion.Windows.Forms.ButtonAppearance
        Public Property ComboEditBackColor As Color

        Public Property UseVisualStyle() As Boolean
            Get
                Return UseVisualStyleBackColor
            End Get
            Set(ByVal value As Boolean)
                UseVisualStyleBackColor = value
            End Set
        End Property
    End Class
End Namespace
