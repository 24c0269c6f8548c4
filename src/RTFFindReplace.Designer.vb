Partial Class RTFFindReplace
    Inherits com.sap.bi.et.wad.ui.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents txtSearch As com.sap.bi.et.wad.ui.Controls.BExBCHistoryTextBox2
    Friend WithEvents txtReplace As com.sap.bi.et.wad.ui.Controls.BExBCHistoryTextBox2
    Friend WithEvents lblFind As com.sap.bi.et.wad.ui.Forms.Label
    Friend WithEvents lblReplace As com.sap.bi.et.wad.ui.Forms.Label
    Friend WithEvents btnReplaceAll As com.sap.bi.et.wad.ui.Forms.Button
    Friend WithEvents btnFind As com.sap.bi.et.wad.ui.Forms.Button
    Friend WithEvents rbtnCurrDoc As com.sap.bi.et.wad.ui.Forms.RadioButton
    Friend WithEvents rbnAllDocs As com.sap.bi.et.wad.ui.Forms.RadioButton
    Friend WithEvents grpScope As com.sap.bi.et.wad.ui.Forms.GroupBox
    Friend WithEvents grpDirection As com.sap.bi.et.wad.ui.Forms.GroupBox
    Friend WithEvents rbnDown As com.sap.bi.et.wad.ui.Forms.RadioButton
    Friend WithEvents rbnUp As com.sap.bi.et.wad.ui.Forms.RadioButton
    Friend WithEvents btnReplace As com.sap.bi.et.wad.ui.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Private WithEvents stbFindReplacex As com.sap.bi.et.wad.ui.Forms.StatusBar
    Friend WithEvents stbFindReplace As com.sap.bi.et.wad.ui.Forms.StatusBarPanel
    Friend WithEvents chkREGExRepl As com.sap.bi.et.wad.ui.Controls.BExBCCheckBox
    Friend WithEvents btnClose As com.sap.bi.et.wad.ui.Forms.Button
    Friend WithEvents btnReplaceExpand As com.sap.bi.et.wad.ui.Forms.Button
    Friend WithEvents chkMatchcase As com.sap.bi.et.wad.ui.Controls.BExBCCheckBox
    Friend WithEvents chkREGEX As com.sap.bi.et.wad.ui.Controls.BExBCCheckBox
    Friend WithEvents chkWordOnly As com.sap.bi.et.wad.ui.Controls.BExBCCheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(RTFFindReplace))
        Me.chkMatchcase = New com.sap.bi.et.wad.ui.Controls.BExBCCheckBox
        Me.chkREGEX = New com.sap.bi.et.wad.ui.Controls.BExBCCheckBox
        Me.rbtnCurrDoc = New com.sap.bi.et.wad.ui.Forms.RadioButton
        Me.rbnAllDocs = New com.sap.bi.et.wad.ui.Forms.RadioButton
        Me.txtSearch = New com.sap.bi.et.wad.ui.Controls.BExBCHistoryTextBox2
        Me.txtReplace = New com.sap.bi.et.wad.ui.Controls.BExBCHistoryTextBox2
        Me.lblFind = New com.sap.bi.et.wad.ui.Forms.Label
        Me.lblReplace = New com.sap.bi.et.wad.ui.Forms.Label
        Me.btnReplaceAll = New com.sap.bi.et.wad.ui.Forms.Button
        Me.btnReplace = New com.sap.bi.et.wad.ui.Forms.Button
        Me.btnClose = New com.sap.bi.et.wad.ui.Forms.Button
        Me.btnFind = New com.sap.bi.et.wad.ui.Forms.Button
        Me.grpScope = New com.sap.bi.et.wad.ui.Forms.GroupBox
        Me.chkWordOnly = New com.sap.bi.et.wad.ui.Controls.BExBCCheckBox
        Me.grpDirection = New com.sap.bi.et.wad.ui.Forms.GroupBox
        Me.rbnDown = New com.sap.bi.et.wad.ui.Forms.RadioButton
        Me.rbnUp = New com.sap.bi.et.wad.ui.Forms.RadioButton
        Me.stbFindReplacex = New com.sap.bi.et.wad.ui.Forms.StatusBar
        Me.stbFindReplace = New com.sap.bi.et.wad.ui.Forms.StatusBarPanel
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkREGExRepl = New com.sap.bi.et.wad.ui.Controls.BExBCCheckBox
        Me.btnReplaceExpand = New com.sap.bi.et.wad.ui.Forms.Button
        Me.grpScope.SuspendLayout()
        Me.grpDirection.SuspendLayout()
        CType(Me.stbFindReplace, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chkMatchcase
        '
        Me.chkMatchcase.InitReg = "Match Case"
        Me.chkMatchcase.Location = New System.Drawing.Point(8, 72)
        Me.chkMatchcase.Name = "chkMatchcase"
        Me.chkMatchcase.RegKeyAppKey = ""
        Me.chkMatchcase.RegKeyValueKey = ""
        Me.chkMatchcase.RegMode = com.sap.bi.et.common.BExControls.BExControlsConst.EnumRegMode.RegModeValue
        Me.chkMatchcase.Size = New System.Drawing.Size(208, 16)
        Me.chkMatchcase.TabIndex = 10030
        Me.chkMatchcase.Text = "Match Case"
        '
        'chkREGEX
        '
        Me.chkREGEX.InitReg = "Regular Expression"
        Me.chkREGEX.Location = New System.Drawing.Point(8, 96)
        Me.chkREGEX.Name = "chkREGEX"
        Me.chkREGEX.RegKeyAppKey = ""
        Me.chkREGEX.RegKeyValueKey = ""
        Me.chkREGEX.RegMode = com.sap.bi.et.common.BExControls.BExControlsConst.EnumRegMode.RegModeValue
        Me.chkREGEX.Size = New System.Drawing.Size(208, 16)
        Me.chkREGEX.TabIndex = 10040
        Me.chkREGEX.Text = "Regular Expression"
        '
        'rbtnCurrDoc
        '
        Me.rbtnCurrDoc.Checked = True
        Me.rbtnCurrDoc.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtnCurrDoc.Location = New System.Drawing.Point(8, 16)
        Me.rbtnCurrDoc.Name = "rbtnCurrDoc"
        Me.rbtnCurrDoc.Size = New System.Drawing.Size(152, 24)
        Me.rbtnCurrDoc.TabIndex = 2
        Me.rbtnCurrDoc.TabStop = True
        Me.rbtnCurrDoc.Text = "Current Document"
        '
        'rbnAllDocs
        '
        Me.rbnAllDocs.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbnAllDocs.Location = New System.Drawing.Point(8, 40)
        Me.rbnAllDocs.Name = "rbnAllDocs"
        Me.rbnAllDocs.Size = New System.Drawing.Size(160, 24)
        Me.rbnAllDocs.TabIndex = 3
        Me.rbnAllDocs.Text = "All Open Documents"
        '
        'txtSearch
        '
        Me.txtSearch.InitReg = "Searchstring"
        Me.txtSearch.Location = New System.Drawing.Point(88, 8)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.RegKeyAppKey = ""
        Me.txtSearch.RegKeyValueKey = ""
        Me.txtSearch.RegMode = com.sap.bi.et.common.BExControls.BExControlsConst.EnumRegMode.RegModeHistory
        Me.txtSearch.RestrictionMode = com.sap.bi.et.common.BExControls.IBExBCRestriction.BExBCRestrictionMode.Editable
        Me.txtSearch.Size = New System.Drawing.Size(288, 21)
        Me.txtSearch.TabIndex = 10010
        Me.txtSearch.Text = "Searchstring"
        '
        'txtReplace
        '
        Me.txtReplace.InitReg = "ReplaceString"
        Me.txtReplace.Location = New System.Drawing.Point(88, 40)
        Me.txtReplace.Name = "txtReplace"
        Me.txtReplace.RegKeyAppKey = ""
        Me.txtReplace.RegKeyValueKey = ""
        Me.txtReplace.RegMode = com.sap.bi.et.common.BExControls.BExControlsConst.EnumRegMode.RegModeHistory
        Me.txtReplace.RestrictionMode = com.sap.bi.et.common.BExControls.IBExBCRestriction.BExBCRestrictionMode.Editable
        Me.txtReplace.Size = New System.Drawing.Size(288, 21)
        Me.txtReplace.TabIndex = 10020
        Me.txtReplace.Text = "ReplaceString"
        '
        'lblFind
        '
        Me.lblFind.Location = New System.Drawing.Point(8, 8)
        Me.lblFind.Name = "lblFind"
        Me.lblFind.Size = New System.Drawing.Size(80, 24)
        Me.lblFind.TabIndex = 10009
        Me.lblFind.Text = "Find"
        Me.lblFind.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblReplace
        '
        Me.lblReplace.Location = New System.Drawing.Point(8, 40)
        Me.lblReplace.Name = "lblReplace"
        Me.lblReplace.Size = New System.Drawing.Size(80, 24)
        Me.lblReplace.TabIndex = 10019
        Me.lblReplace.Text = "Replace with"
        Me.lblReplace.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnReplaceAll
        '
        Me.btnReplaceAll.Appearance = CType(1, Syncfusion.Windows.Forms.ButtonAppearance)
        Me.btnReplaceAll.ComboEditBackColor = System.Drawing.Color.Empty
        Me.btnReplaceAll.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnReplaceAll.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnReplaceAll.Location = New System.Drawing.Point(384, 72)
        Me.btnReplaceAll.Name = "btnReplaceAll"
        Me.btnReplaceAll.Size = New System.Drawing.Size(88, 22)
        Me.btnReplaceAll.TabIndex = 20030
        Me.btnReplaceAll.Text = "Replace &All"
        Me.btnReplaceAll.UseVisualStyle = False
        '
        'btnReplace
        '
        Me.btnReplace.Appearance = CType(1, Syncfusion.Windows.Forms.ButtonAppearance)
        Me.btnReplace.ComboEditBackColor = System.Drawing.Color.Empty
        Me.btnReplace.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnReplace.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnReplace.Location = New System.Drawing.Point(384, 40)
        Me.btnReplace.Name = "btnReplace"
        Me.btnReplace.Size = New System.Drawing.Size(88, 22)
        Me.btnReplace.TabIndex = 10025
        Me.btnReplace.Text = " &Replace"
        Me.btnReplace.UseVisualStyle = False
        Me.btnReplace.Visible = False
        '
        'btnClose
        '
        Me.btnClose.Appearance = CType(1, Syncfusion.Windows.Forms.ButtonAppearance)
        Me.btnClose.ComboEditBackColor = System.Drawing.Color.Empty
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClose.Location = New System.Drawing.Point(384, 117)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(88, 22)
        Me.btnClose.TabIndex = 20040
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyle = False
        '
        'btnFind
        '
        Me.btnFind.Appearance = CType(1, Syncfusion.Windows.Forms.ButtonAppearance)
        Me.btnFind.ComboEditBackColor = System.Drawing.Color.Empty
        Me.btnFind.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnFind.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnFind.Location = New System.Drawing.Point(384, 8)
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Size = New System.Drawing.Size(88, 22)
        Me.btnFind.TabIndex = 20010
        Me.btnFind.Text = "&Find Next"
        Me.btnFind.UseVisualStyle = False
        '
        'grpScope
        '
        Me.grpScope.Controls.Add(Me.rbtnCurrDoc)
        Me.grpScope.Controls.Add(Me.rbnAllDocs)
        Me.grpScope.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpScope.Location = New System.Drawing.Point(16, 184)
        Me.grpScope.Name = "grpScope"
        Me.grpScope.Size = New System.Drawing.Size(192, 72)
        Me.grpScope.TabIndex = 12
        Me.grpScope.Text = "Search"
        Me.grpScope.Visible = False
        '
        'chkWordOnly
        '
        Me.chkWordOnly.InitReg = "Match Whole word only"
        Me.chkWordOnly.Location = New System.Drawing.Point(8, 120)
        Me.chkWordOnly.Name = "chkWordOnly"
        Me.chkWordOnly.RegKeyAppKey = ""
        Me.chkWordOnly.RegKeyValueKey = ""
        Me.chkWordOnly.RegMode = com.sap.bi.et.common.BExControls.BExControlsConst.EnumRegMode.RegModeValue
        Me.chkWordOnly.Size = New System.Drawing.Size(208, 16)
        Me.chkWordOnly.TabIndex = 10050
        Me.chkWordOnly.Text = "Match Whole word only"
        '
        'grpDirection
        '
        Me.grpDirection.Controls.Add(Me.rbnDown)
        Me.grpDirection.Controls.Add(Me.rbnUp)
        Me.grpDirection.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpDirection.Location = New System.Drawing.Point(232, 64)
        Me.grpDirection.Name = "grpDirection"
        Me.grpDirection.Size = New System.Drawing.Size(144, 76)
        Me.grpDirection.TabIndex = 10070
        Me.grpDirection.Text = "Direction"
        '
        'rbnDown
        '
        Me.rbnDown.Checked = True
        Me.rbnDown.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbnDown.Location = New System.Drawing.Point(8, 16)
        Me.rbnDown.Name = "rbnDown"
        Me.rbnDown.Size = New System.Drawing.Size(130, 24)
        Me.rbnDown.TabIndex = 10080
        Me.rbnDown.TabStop = True
        Me.rbnDown.Text = "Down"
        '
        'rbnUp
        '
        Me.rbnUp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbnUp.Location = New System.Drawing.Point(8, 45)
        Me.rbnUp.Name = "rbnUp"
        Me.rbnUp.Size = New System.Drawing.Size(130, 24)
        Me.rbnUp.TabIndex = 10090
        Me.rbnUp.Text = "Up"
        '
        'stbFindReplacex
        '
        Me.stbFindReplacex.Location = New System.Drawing.Point(0, 143)
        Me.stbFindReplacex.Name = "stbFindReplacex"
        Me.stbFindReplacex.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.stbFindReplace})
        Me.stbFindReplacex.ShowPanels = True
        Me.stbFindReplacex.Size = New System.Drawing.Size(480, 20)
        Me.stbFindReplacex.SizingGrip = False
        Me.stbFindReplacex.TabIndex = 30010
        '
        'stbFindReplace
        '
        Me.stbFindReplace.Icon = CType(resources.GetObject("stbFindReplace.Icon"), System.Drawing.Icon)
        Me.stbFindReplace.Text = "..."
        Me.stbFindReplace.Width = 600
        '
        'chkREGExRepl
        '
        Me.chkREGExRepl.InitReg = "Replace with Regular Expression"
        Me.chkREGExRepl.Location = New System.Drawing.Point(8, 120)
        Me.chkREGExRepl.Name = "chkREGExRepl"
        Me.chkREGExRepl.RegKeyAppKey = ""
        Me.chkREGExRepl.RegKeyValueKey = ""
        Me.chkREGExRepl.RegMode = com.sap.bi.et.common.BExControls.BExControlsConst.EnumRegMode.RegModeValue
        Me.chkREGExRepl.Size = New System.Drawing.Size(208, 16)
        Me.chkREGExRepl.TabIndex = 10060
        Me.chkREGExRepl.Text = "Replace with Regular Expression"
        Me.chkREGExRepl.Visible = False
        '
        'btnReplaceExpand
        '
        Me.btnReplaceExpand.Appearance = CType(1, Syncfusion.Windows.Forms.ButtonAppearance)
        Me.btnReplaceExpand.ComboEditBackColor = System.Drawing.Color.Empty
        Me.btnReplaceExpand.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnReplaceExpand.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnReplaceExpand.Location = New System.Drawing.Point(384, 40)
        Me.btnReplaceExpand.Name = "btnReplaceExpand"
        Me.btnReplaceExpand.Size = New System.Drawing.Size(88, 22)
        Me.btnReplaceExpand.TabIndex = 20020
        Me.btnReplaceExpand.Text = "Replace v"
        Me.btnReplaceExpand.UseVisualStyle = False
        '
        'RTFFindReplace
        '
        Me.AcceptButton = Me.btnFind
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(480, 163)
        Me.Controls.Add(Me.btnReplaceExpand)
        Me.Controls.Add(Me.stbFindReplacex)
        Me.Controls.Add(Me.chkWordOnly)
        Me.Controls.Add(Me.grpScope)
        Me.Controls.Add(Me.btnFind)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnReplace)
        Me.Controls.Add(Me.btnReplaceAll)
        Me.Controls.Add(Me.lblReplace)
        Me.Controls.Add(Me.lblFind)
        Me.Controls.Add(Me.txtReplace)
        Me.Controls.Add(Me.txtSearch)
        Me.Controls.Add(Me.chkREGEX)
        Me.Controls.Add(Me.chkMatchcase)
        Me.Controls.Add(Me.grpDirection)
        Me.Controls.Add(Me.chkREGExRepl)
        Me.KeyPreview = True
        Me.Name = "RTFFindReplace"
        Me.Text = "Find String"
        Me.grpScope.ResumeLayout(False)
        Me.grpDirection.ResumeLayout(False)
        CType(Me.stbFindReplace, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
