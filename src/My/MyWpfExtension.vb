' Exposes lazily created objects through the My namespace: computer, user, log and a window
' collection, plus the running WPF application cast to the app's own Application type. Each
' backing field is a ThreadSafeObjectProvider, so every property hands each thread its own
' instance rather than one shared across threads. The MyGroupCollection attribute on MyWindows
' names Create__Instance__ and Dispose__Instance__ as the factory and disposer for default Window
' instances. Creation builds a window only when the cached reference is Nothing and refuses
' reentrant creation of the same window type on one thread, while disposal only clears the
' reference.
Imports System.ComponentModel

Namespace My
    <HideModuleName()>
    Friend Module MyWpfExtension
        ''' <summary>
        ''' GetInstance creates the object on first use per thread, so two threads reading Computer
        ''' get different objects.
        ''' </summary>
        Private _computer As New ThreadSafeObjectProvider(Of Devices.Computer)
        Private _user As New ThreadSafeObjectProvider(Of ApplicationServices.User)
        Private _windows As New ThreadSafeObjectProvider(Of MyWindows)
        Private _log As New ThreadSafeObjectProvider(Of Logging.Log)

        Friend ReadOnly Property Application() As BKSpotLight.Application
            Get
                ' Returns Nothing while no WPF application is running, and throws
                ' InvalidCastException if the running application is not a BKSpotLight.Application.
                Return CType(System.Windows.Application.Current, BKSpotLight.Application)
            End Get
        End Property

        Friend ReadOnly Property Computer() As Devices.Computer
            Get
                Return _computer.GetInstance()
            End Get
        End Property

        Friend ReadOnly Property User() As ApplicationServices.User
            Get
                Return _user.GetInstance()
            End Get
        End Property

        Friend ReadOnly Property Log() As Logging.Log
            Get
                Return _log.GetInstance()
            End Get
        End Property

        Friend ReadOnly Property Windows() As MyWindows
            <DebuggerHidden()>
            Get
                Return _windows.GetInstance()
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)>
        <MyGroupCollection("System.Windows.Window", "Create__Instance__", "Dispose__Instance__", "My.MyWpfExtenstionModule.Windows")>
        Friend NotInheritable Class MyWindows
            ''' <summary>
            ''' ThreadStatic gives each thread its own record of windows under construction. It
            ''' starts as Nothing and is created on demand below, because a ThreadStatic field
            ''' initializer would run on only one thread.
            ''' </summary>
            <ThreadStatic()>
            Private Shared _windowBeingCreated As Hashtable

            <DebuggerHidden()>
            <EditorBrowsable(EditorBrowsableState.Never)>
            Public Sub New()
            End Sub

            <DebuggerHidden()>
            Private Shared Function Create__Instance__(Of T As {New, System.Windows.Window})(ByVal instance As T) As T
                ' Nothing means there is no cached window yet. The type is recorded while the
                ' window is constructed, so a constructor that asks for its own default window
                ' throws instead of recursing without end.
                If instance Is Nothing Then
                    If _windowBeingCreated IsNot Nothing Then
                        If _windowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New InvalidOperationException("[unreadable]")
                        End If
                    Else
                        _windowBeingCreated = New Hashtable()
                    End If
                    ' The Hashtable is used as a set of types; the value stored is always Nothing.
                    _windowBeingCreated.Add(GetType(T), Nothing)
                    ' The Finally clears the entry even when the constructor throws, so a failed
                    ' creation does not block every later attempt for that type on this thread.
                    Try
                        Return New T()
                    Finally
                        _windowBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    Return instance
                End If
            End Function

            <DebuggerHidden()>
            Private Sub Dispose__Instance__(Of T As System.Windows.Window)(ByRef instance As T)
                ' Only the caller's reference is cleared through ByRef; the window itself is not
                ' closed here, and the next access creates a fresh one.
                instance = Nothing
            End Sub

            ''' <summary>
            ''' This override and the ones below keep base behaviour and are only hidden from the
            ''' editor's member list.
            ''' </summary>
            <EditorBrowsable(EditorBrowsableState.Never)>
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function

            <EditorBrowsable(EditorBrowsableState.Never)>
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode()
            End Function

            <EditorBrowsable(EditorBrowsableState.Never)>
            Friend Overloads Function [GetType]() As Type
                Return GetType(MyWindows)
            End Function

            <EditorBrowsable(EditorBrowsableState.Never)>
            Public Overrides Function ToString() As String
                Return MyBase.ToString()
            End Function
        End Class
    End Module
End Namespace
