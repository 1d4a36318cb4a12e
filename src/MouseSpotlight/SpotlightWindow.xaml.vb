' Shows a maximized, topmost window whose view model gets the scaled mouse position every 10 ms.
' The constructor first allows only one running copy and requires a set command line, exiting
' otherwise. It then starts a background loop that runs until OnClosed clears the shared isShown
' flag.
Imports System.Diagnostics
Imports System.Globalization
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows
Imports System.Windows.Data

Imports Library.Common

Namespace MouseSpotlight
Partial Public NotInheritable Class SpotlightWindow
    Inherits Window

    <DllImport("user32.dll", EntryPoint:="SetForegroundWindow", SetLastError:=True)>
    Private Shared Function SetForegroundWindow(hWnd As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll", EntryPoint:="ShowWindowAsync")>
    Private Shared Function ShowWindowAsync(hWnd As IntPtr, nCmdShow As Integer) As Boolean
    End Function
    Sub New()
        ' 此调用是设计器所必需的。
        InitializeComponent()
        ' 在 InitializeComponent() 调用之后添加任何初始化。
        Dim existProcess = GetExistProcess()
        ' Another copy from the same executable is killed and this one exits too, so a second
        ' launch closes both.
        If existProcess.Count > 0 Then
            For Each p In existProcess
                p.Kill()
            Next
            Environment.Exit(1)
        End If
        If Command.Length > 0 Then
            ' The command line must equal the decoded value followed by Info.AppV; otherwise a
            ' message is shown and the process exits with code 1.
            If Not Command() = Encry.BKDecry("⢓⒆⬔Ⱶ⍄⤘⁠⁂⠝⡉ⱻ⌺⠢᠂⑬ᑬℒ⁜℀ᮦ᱘ᢼ↬℘ᵐ⸌᭾c") & Info.AppV Then
                MsgBox("⪓⩈⺦⼠⽶頺ŏɡĉ⎶Ȝ廬湙⒃ⴢ▐湲㜰ÔÖa栀羞Ý熚⾌¨ᚦ乎鿊-t櫨⤒Ȝ儘Ƭňō€南む攒ㇷ䥇睅朶ē硙贂䚎饣瀈ᾤ")
                Environment.Exit(1)
            End If
        Else
            MsgBox("⪓⩈⺦⼠⽶頺ŏɡĉ⎶Ȝ廬湙⒃ⴢ▐湲㜰ÔÖa栀羞Ý熚⾌¨ᚦ乎鿊-t櫨⤒Ȝ儘Ƭňō€南む攒ㇷ䥇睅朶ē硙贂䚎饣瀈ᾤ")
            Environment.Exit(1)
        End If

        WindowState = WindowState.Maximized
        Topmost = True
        ShowInTaskbar = False

        isShown = True
        _dpi = BKScreen.GetDpi

        Me.DataContext = _viewModel

        'Task lambda
        Task.Run(Sub()
                     Me.RefreshMousePosition()
                 End Sub)

    End Sub

    Private Sub RefreshMousePosition()
        Do While isShown
            ' Pixels are divided by the scale read once at startup; with _dpi 1.5, a mouse at
            ' (1500, 900) gives (1000, 600).
            _viewModel.CircleCenter = New Point(BKScreen.GetMouseX / _dpi, BKScreen.GetMouseY / _dpi)
            Thread.Sleep(10)
        Loop
    End Sub

    Private _viewModel As New BKSpotLight.SpotLightMoudle

    ''' <summary>
    ''' Matches same-named processes, other than this one, whose main module is this assembly's
    ''' file.
    ''' </summary>
    Private Shared Function GetExistProcess() As List(Of Process)
        Dim list_result As New List(Of Process)

        Dim currentProcess As Process = Process.GetCurrentProcess()
        For Each p In Process.GetProcessesByName(currentProcess.ProcessName)
            If p.Id <> currentProcess.Id Then
                If Assembly.GetExecutingAssembly.Location = p.MainModule.FileName Then
                    list_result.Add(p)
                End If
            End If
        Next
        Return list_result
    End Function

    Private _count As Integer = 0
    Private _dpi As Double = 1

    Private isShown As Boolean = True
    Protected Overrides Sub OnClosed(e As EventArgs)
        MyBase.OnClosed(e)
        ' Ends the polling loop after its current 10 ms sleep.
        isShown = False

    End Sub

End Class


''' <summary>
''' Turns two bound values, width then height, into a Rect at the origin; both must be boxed
''' Doubles.
''' </summary>
Public NotInheritable Class SizeToRectConverter
    Implements IMultiValueConverter

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        Dim x As Double = DirectCast(values(0), Double)
        Dim y As Double = DirectCast(values(1), Double)
        Return New Rect(0, 0, x, y)
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        ' Only one-way bindings are supported.
        Throw New NotSupportedException()
    End Function
End Class

End Namespace
