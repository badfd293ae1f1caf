Imports System.ComponentModel
Public Class ConsignmentItemsControl
    Inherits System.Windows.Controls.UserControl
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Required by INotifyPropertyChanged so that bindings can subscribe to property changes.
    ''' </summary>
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

End Class
