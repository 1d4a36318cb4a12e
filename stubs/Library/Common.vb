' Stand-in for the maker's common library (Library.Common), which can't be had: only the
' members the program calls. Encry.BKDecry is the maker's decoder of the program's hidden
' strings; no decoder is written here and no key is made, so it returns a new Guid on every
' call, which no launch argument can equal: the launch check refuses every start.
Namespace Common
Public Class Encry
    Public Shared Function BKDecry(text As String) As String
        Return Guid.NewGuid().ToString()
    End Function
End Class

Public Class Info
    ''' <summary>
    ''' The running program's version.
    ''' </summary>
    Public Shared ReadOnly Property AppV As String
        Get
            Return Reflection.Assembly.GetEntryAssembly().GetName().Version.ToString()
        End Get
    End Property
End Class

Public Class CToast
    ''' <summary>
    ''' Shows the message under the title and returns once it is dismissed.
    ''' </summary>
    Public Shared Sub Alert(message As String, title As String)
        MessageBox.Show(message, title)
    End Sub
End Class

Public Class BKScreen
    ''' <summary>
    ''' The screen's scale factor, its DPI / 96: 1.5 at 144 DPI.
    ''' </summary>
    Public Shared Function GetDpi() As Double
        Using g = Drawing.Graphics.FromHwnd(IntPtr.Zero)
            Return g.DpiX / 96
        End Using
    End Function

    Public Shared Function GetMouseX() As Integer
        Return Cursor.Position.X
    End Function

    Public Shared Function GetMouseY() As Integer
        Return Cursor.Position.Y
    End Function
End Class
End Namespace
