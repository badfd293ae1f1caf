''' <summary>
''' Empty WPF user control with no behaviour of its own here.
''' </summary>
Public Class PlainScreen
    Inherits System.Windows.Controls.UserControl

End Class
