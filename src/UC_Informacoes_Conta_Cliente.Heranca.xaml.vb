' Plain UserControl base with no members of its own.
Imports System.Windows.Controls

Public Class UC_Informacoes_Conta_Cliente
    Inherits UserControl

End Class
