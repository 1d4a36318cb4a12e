' Runs a maximized, topmost window that leaves the taskbar empty and feeds the screen mouse
' position into its view model. On construction it ends any other copy of the same executable and
' exits itself. It also exits unless the command line equals a decrypted constant joined with the
' app version. A background loop then polls the mouse every 10 ms until OnClosed clears _showing.
' SizeToRectConverter turns bound width and height into a Rect at the origin.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Threading

Namespace Views
Partial Public NotInheritable Class MainWindow
    <DllImport("user32.dll", SetLastError:=True, EntryPoint:="SetForegroundWindow")>
    Private Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
    End Function
    <DllImport("user32.dll", EntryPoint:="ShowWindowAsync")>
    Private Shared Function ShowWindowAsync(ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
    End Function
    Private _vm As New BKSpotLight.SpotLightMoudle
    Private _processCount As Integer = 0
    Private _scale As Double = 1.0
    Sub New()
        InitializeComponent()
        Dim processes = GetExistProcess()
        ' Finding a duplicate ends both copies: launching a second instance kills the first, then
        ' the second exits with code 1.
        If processes.Count > 0 Then
            For Each processOne In processes
                processOne.Kill()
            Next
            Environment.Exit(1)
        End If

        If Command().Length = 0 Then
            Library.Common.CToast.Alert("E4PIARE8GMI8U3BW", "[unreadable]")
            Environment.Exit(1)
        Else
            ' The whole argument string must match exactly; anything extra or missing shows the
            ' toast and exits.
            If Command() <> Library.Common.Encry.BKDecry("BRVCK8HU5QMQ") & Library.Common.Info.AppV Then
                Library.Common.CToast.Alert("E4PIARE8GMI8U3BW", "[unreadable]")
                Environment.Exit(1)
            End If
        End If

        WindowState = System.Windows.WindowState.Maximized
        Topmost = True
        ShowInTaskbar = False
        _showing = True
        ' Mouse coordinates are divided by this value: with 1.5 and the cursor at pixel (1500,
        ' 900), CircleCenter becomes (1000, 600).
        _scale = Library.Common.BKScreen.GetDpi()
        DataContext = _vm
        ' Open background thread
        Task.Run(Sub() UpdateMousePosition())
    End Sub

    ''' <summary>When the window is close, exit loop</summary>
    Protected Overrides Sub OnClosed(ByVal e As EventArgs)
        MyBase.OnClosed(e)
        ' Clearing the flag ends the polling loop within one 10 ms sleep.
        _showing = False
    End Sub

    Dim _showing As Boolean = True

    ''' <summary>When the window is open, start get mouse position</summary>
    Private Sub UpdateMousePosition()
        While _showing
            ' Runs on a thread-pool thread, not the UI thread, so the view model is written from a
            ' background thread.
            _vm.CircleCenter = New System.Windows.Point(Library.Common.BKScreen.GetMouseX() / _scale, Library.Common.BKScreen.GetMouseY() / _scale)
            Thread.Sleep(10)
        End While
    End Sub

    Private Shared Function GetExistProcess() As List(Of Process)
        Dim currentProcess = Process.GetCurrentProcess()
        Dim match As New List(Of Process)
        For Each candidate In Process.GetProcessesByName(currentProcess.ProcessName)
            If candidate.Id <> currentProcess.Id Then
                ' Comparing full file paths skips unrelated processes that merely share the
                ' process name.
                If Assembly.GetExecutingAssembly().Location = candidate.MainModule.FileName Then
                    match.Add(candidate)
                End If
            End If
        Next
        Return match
    End Function
End Class

Public NotInheritable Class SizeToRectConverter
    Implements System.Windows.Data.IMultiValueConverter

    Public Function Convert(ByVal values() As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        ' DirectCast needs both values to be boxed Doubles; any other value throws
        ' InvalidCastException. Width 200 and height 100 give Rect(0, 0, 200, 100).
        Dim width As Double = DirectCast(values(0), Double)
        Dim height As Double = DirectCast(values(1), Double)
        Return New System.Windows.Rect(0, 0, width, height)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        ' The converter is one-way; a two-way binding that writes back throws here.
        Throw New NotSupportedException()
    End Function

End Class
End Namespace
