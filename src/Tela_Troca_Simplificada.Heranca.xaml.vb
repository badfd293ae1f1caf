' WPF user control that declares no members of its own here.
Imports System.Windows.Controls
Public Class Tela_Troca_Simplificada
    Inherits UserControl

End Class
