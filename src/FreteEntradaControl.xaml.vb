' Declares an empty WPF user control that inherits UserControl and adds no code.
Imports System.Windows.Controls

Class FreteEntradaControl
    Inherits UserControl

End Class
