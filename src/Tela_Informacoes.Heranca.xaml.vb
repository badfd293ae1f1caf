' Plain UserControl base with no members of its own.
Imports System.Windows.Controls

Public Class Tela_Informacoes
    Inherits UserControl

End Class
