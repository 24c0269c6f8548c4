<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs every test body on one UI thread with a message loop, as the editor's timers, shared
''' panel and Invoke calls expect, and gives the helpers the tests drive the editor with.
''' </summary>
Public Module UI
    Private sInvoker As Control
    Private ReadOnly sLock As New Object

    Public Sub Run(ByVal iBody As Action)
        SyncLock sLock
            If sInvoker Is Nothing Then
                Dim lReady As New Threading.ManualResetEvent(False)
                Dim lThread As New Threading.Thread(Sub()
                                                        sInvoker = New Control()
                                                        Dim lHandle As IntPtr = sInvoker.Handle
                                                        lReady.Set()
                                                        Application.Run()
                                                    End Sub)
                lThread.SetApartmentState(Threading.ApartmentState.STA)
                lThread.IsBackground = True
                lThread.Start()
                lReady.WaitOne()
            End If
        End SyncLock
        Dim lError As Exception = Nothing
        sInvoker.Invoke(New MethodInvoker(Sub()
                                              Try
                                                  iBody()
                                              Catch ex As Exception
                                                  lError = ex
                                              End Try
                                          End Sub))
        If lError IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(lError).Throw()
    End Sub

    ''' <summary>Pumps messages until iCondition holds or iMs have passed.</summary>
    Public Function WaitFor(ByVal iCondition As Func(Of Boolean), Optional ByVal iMs As Integer = 4000) As Boolean
        Dim lEnd As Date = Date.Now.AddMilliseconds(iMs)
        Do
            Application.DoEvents()
            If iCondition() Then Return True
            Threading.Thread.Sleep(10)
        Loop While Date.Now < lEnd
        Return iCondition()
    End Function

    Public Sub Pump(ByVal iMs As Integer)
        WaitFor(Function() False, iMs)
    End Sub

    ''' <summary>Calls a control's protected On… method, as the control does on a real event.</summary>
    Public Sub Invoke(ByVal iControl As Control, ByVal iMethod As String, ByVal iArgs As EventArgs)
        GetType(Control).GetMethod(iMethod, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(iControl, {iArgs})
    End Sub

    ''' <summary>Sends real mouse and keyboard input through xdotool, pumping while it runs.</summary>
    Public Sub Xdotool(ByVal ParamArray iArgs() As Object)
        Using lRun As Process = Process.Start(New ProcessStartInfo("xdotool", String.Join(" ", iArgs)) With {.UseShellExecute = False})
            WaitFor(Function() lRun.HasExited, 5000)
        End Using
        Pump(100)
    End Sub

    ''' <summary>Runs iAction, closing each message box it opens; gives their captions.</summary>
    Public Function MessageBoxesOf(ByVal iAction As Action) As List(Of String)
        Dim lCaptions As New List(Of String)
        Using lTimer As New Timer With {.Interval = 100}
            AddHandler lTimer.Tick, Sub()
                                        For Each lForm As Form In Application.OpenForms.Cast(Of Form).ToList()
                                            If lForm.Modal AndAlso lForm.GetType.Name.Contains("MessageBox") Then
                                                lCaptions.Add(lForm.Text)
                                                lForm.Close()
                                            End If
                                        Next
                                    End Sub
            lTimer.Start()
            iAction()
            Pump(200)
        End Using
        Return lCaptions
    End Function
End Module

''' <summary>A shown form holding an editor filled from the shipped data file.</summary>
Public Class EditorForm
    Inherits Form

    Public ReadOnly Editor As New WADRTFISEditor
    Public ReadOnly Keys As WADRTFTestEntryPoint

    Public Sub New(Optional ByVal iText As String = "")
        Size = New Drawing.Size(700, 500)
        Editor.Size = New Drawing.Size(600, 400)
        Controls.Add(Editor)
        WADRTFTextPosPanel.DefInstance.Top = 420
        Controls.Add(WADRTFTextPosPanel.DefInstance)
        Editor.InitDTSIntellisense(, "dtsIS.xml")
        Keys = New WADRTFTestEntryPoint(Editor)
        Show()
        Editor.Text = iText
        Editor.Focus()
        Pump(100)
    End Sub

    ''' <summary>The shared panel outlives the form, as it does a host's form.</summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Controls.Remove(WADRTFTextPosPanel.DefInstance)
        MyBase.Dispose(disposing)
    End Sub

    Public ReadOnly Property DropDown() As WADISDropDown
        Get
            Return Controls.OfType(Of WADISDropDown).First()
        End Get
    End Property

    ''' <summary>Types iText at the caret one character at a time.</summary>
    Public Sub Type(ByVal iText As String)
        For Each lChar As Char In iText
            Editor.SelectedText = lChar
            Application.DoEvents()
        Next
    End Sub

    Public Function ListTexts() As List(Of String)
        Return DropDown.Items.Cast(Of DataRowView).Select(Function(r) CStr(r("DISPLAYTEXT"))).ToList()
    End Function
End Class
