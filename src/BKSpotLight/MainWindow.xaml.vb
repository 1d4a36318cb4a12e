' Shows a maximized, topmost overlay window whose bound module follows the mouse pointer. The
' constructor first looks for other running copies of the same executable, then checks a required
' command-line argument, and exits if either check fails. Only after both checks pass does it bind
' the module and start a background loop. The loop polls the cursor every 10 ms until closing the
' window clears Running.
Imports System.Windows
Imports Library
Imports System.Runtime.InteropServices
Imports System.Threading

Namespace BKSpotLight
Public Class MainWindow

    Private SLMoudle As New SpotLightMoudle

    <DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function SetForegroundWindow(hWnd As IntPtr) As Boolean
    End Function
    ' 用于显示窗口
    <DllImport("user32.dll")>
    Private Shared Function ShowWindowAsync(hWnd As IntPtr, nCmdShow As Integer) As Boolean
    End Function

    Private WidthHeight As Integer = 0

    Private DPI As Double = 1

    Private Running As Boolean = True
    Protected Overrides Sub OnClosed(e As EventArgs)
        MyBase.OnClosed(e)
        ' Clearing the flag lets the GetMouseXY loop stop at its next check.
        Running = False
    End Sub

    Public Sub New()
        ' 此调用是设计器所必需的。
        InitializeComponent()


        Dim existProcess = GetExistProcess()



        ' If an overlay is already up, each copy is killed and this instance exits with code 1
        ' too, so a second launch turns the overlay off.
        If existProcess.Count > 0 Then

            For Each p In existProcess
                p.Kill()

            Next

            Environment.Exit(1)

        End If


        ' Command holds the raw argument text, which must equal a decrypted prefix followed by the
        ' app version. Otherwise an alert is shown and the process exits with code 1.
        If Command.Length > 0 Then
            If Command() <> Common.Encry.BKDecry("zC&HHBd?") + Common.Info.AppV Then
                Common.CToast.Alert("请在不坑盒子中启用本程序，不支持单独使用。", "温馨提示")
                Environment.Exit(1)
            End If
        Else
            Common.CToast.Alert("请在不坑盒子中启用本程序，不支持单独使用。", "温馨提示")
            Environment.Exit(1)
        End If


        ' 在 InitializeComponent() 调用之后添加任何初始化。
        Me.WindowState = WindowState.Maximized
        Me.Topmost = True
        Me.ShowInTaskbar = False

        Running = True
        ' The DPI scale is read once here. The loop divides raw pixel positions by it to get WPF
        ' units, e.g. pixel 300 at scale 1.5 becomes 200.
        DPI = Library.Common.BKScreen.GetDpi()

        Me.DataContext = SLMoudle

        ' Polling runs on a thread-pool task so the constructor can return.
        Task.Run(
            Sub()
                GetMouseXY()
            End Sub)

    End Sub

    Private Sub GetMouseXY()

        Do While Running

            ' Each pass replaces CircleCenter, which raises PropertyChanged from this background
            ' thread.
            SLMoudle.CircleCenter = New Point(Library.Common.BKScreen.GetMouseX() / DPI, Library.Common.BKScreen.GetMouseY() / DPI)


            Thread.Sleep(10)
        Loop


    End Sub

    Private Shared Function GetExistProcess() As List(Of Process)
        Dim current As Process = Process.GetCurrentProcess()
        Dim processes As New List(Of Process)

        For Each process As Process In Process.GetProcessesByName(current.ProcessName)
            If process.Id <> current.Id Then
                ' Only processes started from the same file path count, so programs elsewhere that
                ' share the name are left alone.
                If Reflection.Assembly.GetExecutingAssembly().Location = process.MainModule.FileName Then
                    processes.Add(process)
                End If
            End If
        Next

        Return processes
    End Function

End Class
End Namespace
