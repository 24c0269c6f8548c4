Partial Class WADISDropDown
  Inherits com.sap.bi.et.wad.ui.Forms.ListBox

  'Form overrides dispose to clean up the component list.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    mTimerRC.Stop()
    mTimerRC.Dispose()
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  ' Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  Friend Shared WithEvents OdbcDataAdapter1 As System.Data.Odbc.OdbcDataAdapter
  Friend Shared WithEvents OdbcSelectCommand1 As System.Data.Odbc.OdbcCommand
  Friend Shared WithEvents OdbcConnection1 As System.Data.Odbc.OdbcConnection
  Friend WithEvents dtvLIST As System.Data.DataView
  Friend WithEvents OdbcDataAdapterHEADMATCH As System.Data.Odbc.OdbcDataAdapter
  Friend WithEvents OdbcSelectCommandHEADMATCH As System.Data.Odbc.OdbcCommand
  Friend WithEvents OdbcDataAdapterISINSERTS As System.Data.Odbc.OdbcDataAdapter
  Friend WithEvents DtsIS1 As dtsIS
  Friend WithEvents OdbcSelectCommand4 As System.Data.Odbc.OdbcCommand

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.dtvLIST = New System.Data.DataView()
    Me.DtsIS1 = New dtsIS()
    CType(Me.dtvLIST, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    Me.BeginUpdate()
    '
    'dtvLIST
    '
    Me.dtvLIST.Table = Me.DtsIS1.ISINSERTS
    '
    'ListBox1
    '
    Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.DataSource = Me.dtvLIST
    Me.DisplayMember = "DISPLAYTEXT"
    Me.Location = New System.Drawing.Point(0, 0)
    Me.Name = "ListBox1"
    Me.Size = New System.Drawing.Size(208, 145)
    Me.TabIndex = 0
    Me.ValueMember = "ID"
    Me.EndUpdate()
    '
    'WADIsDD
    '
    Me.Name = "WADIsDD"
    Me.Size = New System.Drawing.Size(208, 152)
    CType(Me.dtvLIST, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.EndUpdate()

    mTimerRC = New com.sap.bi.et.wad.ui.Forms.Timer
    Me.mTimerRC.Interval = 1500


  End Sub

End Class
