' Holds the spotlight's centre point for data binding. Every assignment to CircleCenter raises
' PropertyChanged, even when the value is unchanged. Points exposes the instance itself as a
' one-element array.
Imports System.ComponentModel
Imports System.Windows

Namespace BKSpotLight
Friend Class SpotLightMoudle
    Implements INotifyPropertyChanged

    Private _circleCenter As Point

    Public Property CircleCenter As Point
        Get
            Return _circleCenter
        End Get
        Set(value As Point)
            _circleCenter = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("CircleCenter"))
        End Set
    End Property

    ''' <summary>
    ''' The items the overlay's ItemsControl draws: this module alone.
    ''' </summary>
    Public ReadOnly Property Points As SpotLightMoudle()
        Get
            ' A new one-element array is built on every read.
            Return {Me}
        End Get
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged


End Class
End Namespace
