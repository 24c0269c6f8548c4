' Stand-in for the outside helper library com.sap.bi.et.common (logging, messages, files,
' texts, shared images, the server's text pool and the control constants); only the members
' the control library calls.
Imports System.IO

Namespace com.sap.bi.et.common.appl
    ''' <summary>Writes the application log to System.Diagnostics.Trace.</summary>
    Public Class Log
        Public Shared Sub Push(ByVal iMsg As String)
            System.Diagnostics.Trace.WriteLine(iMsg, "Log")
        End Sub

        Public Class Trace
            Public Shared Sub Exception(ByVal iEx As System.Exception)
                System.Diagnostics.Trace.WriteLine(iEx.ToString, "Exception")
            End Sub

            Public Shared Sub Fail(ByVal iMsg As String, ByVal iDetail As String)
                System.Diagnostics.Trace.WriteLine(iMsg & " " & iDetail, "Fail")
            End Sub
        End Class

        Public Class Debug
            Public Shared Sub Assert(ByVal iCondition As Boolean, ByVal iMsg As String, ByVal iDetail As String)
                If Not iCondition Then System.Diagnostics.Trace.WriteLine(iMsg & " " & iDetail, "Assert")
            End Sub

            Public Shared Sub Exception(ByVal iMsg As String, ByVal iEx As System.Exception)
                System.Diagnostics.Trace.WriteLine(iMsg & ": " & iEx.ToString, "Exception")
            End Sub
        End Class
    End Class
End Namespace

Namespace com.sap.bi.et.common
    ''' <summary>Shows messages to the user.</summary>
    Public Class Message
        Public Shared Sub Info(ByVal iTitle As String, ByVal iText As String)
            MessageBox.Show(iText, iTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub

        Public Shared Function MsgBox(ByVal iText As String, ByVal iStyle As MsgBoxStyle, ByVal iTitle As String) As MsgBoxResult
            Return Microsoft.VisualBasic.Interaction.MsgBox(iText, iStyle, iTitle)
        End Function
    End Class

    Public Class BExFileServices
        Private Shared sDirs As New Stack(Of String)

        Public Shared Function GetEntryAssemblyDirectory() As String
            Dim lEntry As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly()
            If lEntry Is Nothing Then Return AppDomain.CurrentDomain.BaseDirectory
            Return Path.GetDirectoryName(lEntry.Location)
        End Function

        ''' <summary>Remembers the current directory and changes to iDir.</summary>
        Public Shared Sub PushToLocalDirFN(ByVal iDir As String)
            sDirs.Push(Environment.CurrentDirectory)
            Environment.CurrentDirectory = iDir
        End Sub

        Public Shared Sub PopLocalDir()
            Environment.CurrentDirectory = sDirs.Pop()
        End Sub

        Public Shared Function GetTempFileNameFN() As String
            Return Path.GetTempFileName()
        End Function
    End Class

    Public Class BExTrace
        Public Shared TrcApp As New TraceSwitch("TRCAPP", "Trace Application")
    End Class

    Public Class BExTextServices
        ''' <summary>
        ''' Gives the 0-based line and the 1-based column of iPos, lines ending at line feeds;
        ''' False for a position outside the text.
        ''' </summary>
        Public Shared Function Index2LinePos(ByVal iText As String, ByVal iPos As Integer, ByRef eLine As Integer, ByRef eCol As Integer) As Boolean
            If iText Is Nothing OrElse iPos < 0 OrElse iPos > iText.Length Then Return False
            Dim lLineStart As Integer = 0
            eLine = 0
            Dim lLf As Integer = iText.IndexOf(vbLf)
            Do While lLf >= 0 AndAlso lLf < iPos
                eLine += 1
                lLineStart = lLf + 1
                lLf = iText.IndexOf(vbLf, lLineStart)
            Loop
            eCol = iPos - lLineStart + 1
            Return True
        End Function
    End Class

    ''' <summary>The shared image list; here every image is a blank placeholder.</summary>
    Public Class BExSharedImageList
        Private Shared sSmallImageList As ImageList

        Public Shared ReadOnly Property SmallImageList() As ImageList
            Get
                If sSmallImageList Is Nothing Then
                    sSmallImageList = New ImageList()
                    Dim lBlank As New Bitmap(16, 16)
                    For i As Integer = 0 To 577
                        sSmallImageList.Images.Add(lBlank)
                    Next
                End If
                Return sSmallImageList
            End Get
        End Property

        Public Shared Function Image2Icon(ByVal iImage As Image) As Icon
            Return Icon.FromHandle(New Bitmap(iImage).GetHicon())
        End Function
    End Class
End Namespace

Namespace com.sap.bi.et.common.Communication
    ''' <summary>The server's text pool, which holds no texts here.</summary>
    Public Class BExTextPool
        Public Shared Function BWTextReport(ByVal iReport As String, ByVal iKey As String, ByVal iDefault As String) As String
            Return iDefault
        End Function
    End Class
End Namespace

Namespace com.sap.bi.et.common.BExControls
    Public Class BExControlsConst
        Public Enum EnumRegMode
            RegModeValue
            RegModeHistory
        End Enum
    End Class

    Public Interface IBExBCRestriction
        Enum BExBCRestrictionMode
            Editable
        End Enum
    End Interface
End Namespace
