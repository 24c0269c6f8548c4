Option Strict On
Option Explicit On


Partial Public Class WADRTFISEditor
    Inherits ui.Forms.RichTextBox

    '''<summary>
    ''' Required designer variable.
    '''</summary>
    Private components As System.ComponentModel.IContainer

    '''<summary>
    ''' Clean up any resources being used.
    '''</summary>
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents txtIS As WADISDropDown
    Public WithEvents mdbgtxtEvents As ui.Forms.TextBox
    Public WithEvents mdbgtxtState As ui.Forms.TextBox
    '''<summary>
    ''' Method for Designer support - do not change
    ''' the content of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtIS = New WADISDropDown
        Me.SuspendLayout()
        '
        'txtIS
        '
        Me.txtIS.CurrentPrefixTyped = Nothing
        Me.txtIS.ForeColor = System.Drawing.Color.Maroon
        Me.txtIS.Location = New System.Drawing.Point(200, 128)
        Me.txtIS.Name = "txtIS"
        Me.txtIS.Size = New System.Drawing.Size(236, 136)
        Me.txtIS.TabIndex = 0
        Me.txtIS.Visible = False
        '
        'rtfText1
        '
        Me.Location = New System.Drawing.Point(16, 80)
        Me.Name = "rtfText1"
        Me.Size = New System.Drawing.Size(256, 208)
        Me.TabIndex = 1
        Me.Text = "what the ... <bi:item name=""somealong"" value=""taming of the screw"" > and some <bi" & _
            ":param name=""xxx"" value=""something""   type=""liesmich"" > <html style=""background-col" & _
            "or:10pt; border-width:10px;""  > and so on "
        '
        'WADRTFISEditor
        '
        Me.ClientSize = New System.Drawing.Size(456, 589)
        Me.Controls.Add(Me.txtIS)
        Me.Name = "WADRTFISEditor"
        Me.Text = ""
        Me.ResumeLayout(False)

    End Sub

End Class
