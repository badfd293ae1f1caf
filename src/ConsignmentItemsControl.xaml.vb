' Declares a WPF user control that raises property change notifications.
Imports System.ComponentModel
Public Class ConsignmentItemsControl
    Inherits System.Windows.Controls.UserControl
    Implements INotifyPropertyChanged


End Class
