''' <summary>
''' Status bar panel showing the caret's line and column for registered editors; the constructors
''' are private, so only the shared DefInstance exists.
''' </summary>
Public Class WADRTFTextPosPanel
    Private Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for windows.forms Class Composition Designer support
        Container.Add(Me)
    End Sub


    Private Sub New()
        MyBase.New()

        'This call is required by the windows.forms Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MyBase.Size = New Drawing.Size(100, 14)
        MyBase.HAlign = Syncfusion.Windows.Forms.Tools.HorzFlowAlign.Center
        Me.BorderColor = Color.DarkGray
        MyBase.BorderStyle = BorderStyle.FixedSingle
    End Sub

    ' This timer is used to decouple the panel's update rate from the
    ' rate the positions changes arrive.  If updated to frequently, the
    ' UI updates flicker, and if not, then the WADRTFTextPosPanel vaklue
    ' become invalid.
    Private WithEvents mTimer As New com.sap.bi.et.wad.ui.Forms.Timer()
    Private mAbsPos As Integer = 0
    Private mText As String = ""
    Private mColPos As Integer = 0
    Private mLineNum As Integer = 0
    Private mISState As Boolean = True
    Delegate Sub SetTheText()

    'Instance data
    Friend Sub SetPos(ByVal iPos As Integer, ByVal iText As String, ByVal iISState As Boolean)
        SyncLock mTimer
            mAbsPos = iPos
            mText = iText
            mISState = iISState

            mTimer.Stop()
            mTimer.Start()
        End SyncLock
    End Sub

    Private Sub mTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mTimer.Tick
        ' Text and position are read together under the lock, so they come from the same SetPos
        ' call.
        Dim lText As String
        Dim lAbsPos As Integer
        SyncLock mTimer
            mTimer.Stop()
            lText = mText
            lAbsPos = mAbsPos
        End SyncLock

        Dim lLineNum As Integer
        Dim lColNum As Integer

        ' When the conversion fails, the panel keeps its previous text.
        If com.sap.bi.et.common.BExTextServices.Index2LinePos(lText, lAbsPos, lLineNum, lColNum) Then
            ' The displayed column ends up equal to lColNum, because SetPanelText adds the 1 back.
            mColPos = lColNum - 1
            mLineNum = lLineNum + 1 '1-based.
            Dim d As New SetTheText(AddressOf SetPanelText)
            ' Invoke runs SetPanelText on the panel's UI thread and waits for it to finish.
            Me.Invoke(d)
        End If
    End Sub

    Private mMask As String = "Ln &1 Col &2"
    Public WriteOnly Property Mask() As String
        'Valid Masks contain strings '&1' and '&2'. These will be replaced
        'with mLineNum and mColNum respectively.
        Set(ByVal Value As String)
            ' A mask missing either placeholder is rejected and the default is put back.
            If Value.IndexOf("&1") >= 0 AndAlso Value.IndexOf("&2") >= 0 Then
                mMask = Value
            Else
                com.sap.bi.et.common.appl.Log.Trace.Fail("Wrong Mask", "")
                mMask = "Ln &1 Col &2"
            End If
        End Set
    End Property

    Private mStatusBarMode As StatusBarModes = StatusBarModes.Standard
    Public Property StatusBarMode() As StatusBarModes
        Get
            Return mStatusBarMode
        End Get
        Set(ByVal Value As StatusBarModes)
            mStatusBarMode = Value
        End Set
    End Property

    Private Sub SetPanelText()
        Select Case mStatusBarMode
            Case StatusBarModes.Standard
                MyClass.Text = mMask.Replace("&1", mLineNum.ToString).Replace("&2", (mColPos + 1).ToString)
            Case StatusBarModes.ShowISState
                If mISState Then
                    ' The marker is "*" when IntellisenseStateOff was True, otherwise a space, so
                    ' the text length is the same either way.
                    MyClass.Text = mMask.Replace("&1", mLineNum.ToString).Replace("&2", (mColPos + 1).ToString) & "*"
                Else
                    MyClass.Text = mMask.Replace("&1", mLineNum.ToString).Replace("&2", (mColPos + 1).ToString) & " "
                End If
            Case Else
                com.sap.bi.et.common.appl.Log.Trace.Fail("Unknown SBMode", "")
        End Select
    End Sub

    ' This is the default instance shared by all editors that
    ' register themselves with the WADRTFTextPosPanel.
    Private Shared sDefaultInstance As New WADRTFTextPosPanel

    Private Sub OnSelChanged(ByVal iSender As Object, ByVal iEventArgs As System.EventArgs)
        With DirectCast(iSender, WADRTFISEditor)
            ' While ChecksOff is set, changes are ignored and the panel keeps its last position.
            If .ChecksOff = True Then Return
            Me.SetPos(.SelectionStart, .Text, .IntellisenseStateOff)
        End With
    End Sub

    Private Sub OnChecksOffChanged(ByVal iSender As Object, ByVal iEventArgs As System.EventArgs)
        With DirectCast(iSender, WADRTFISEditor)
            If .ChecksOff = True Then Return
            Me.SetPos(.SelectionStart, .Text, .IntellisenseStateOff)
        End With
    End Sub

    ''' <summary>
    ''' All registered editors feed the one shared panel; registering sets the debounce interval to
    ''' 200 ms.
    ''' </summary>
    Friend Shared Sub RegisterTextBox(ByVal iTextBox As WADRTFISEditor)
        AddHandler iTextBox.SelectionChanged, AddressOf sDefaultInstance.OnSelChanged
        AddHandler iTextBox.ChecksOffChanged, AddressOf sDefaultInstance.OnChecksOffChanged
        If sDefaultInstance.mTimer.Interval <> 200 Then
            sDefaultInstance.mTimer.Interval = 200
        End If
    End Sub

    ''' <summary>
    ''' Removes the handlers but leaves the timer interval as it is.
    ''' </summary>
    Friend Shared Sub UnRegisterTextBox(ByVal iTextBox As WADRTFISEditor)
        RemoveHandler iTextBox.SelectionChanged, AddressOf sDefaultInstance.OnSelChanged
        RemoveHandler iTextBox.ChecksOffChanged, AddressOf sDefaultInstance.OnChecksOffChanged
    End Sub

    Public Enum StatusBarModes
        Standard
        ShowISState
    End Enum

    Public Shared ReadOnly Property DefInstance() As WADRTFTextPosPanel
        Get
            Return sDefaultInstance
        End Get
    End Property
End Class
