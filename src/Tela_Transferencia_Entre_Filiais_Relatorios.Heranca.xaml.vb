' Gives Tela_Transferencia_Entre_Filiais_Relatorios the WPF UserControl base class; nothing else
' is declared here.
Imports System.Windows.Controls

Public Class Tela_Transferencia_Entre_Filiais_Relatorios
    Inherits UserControl
End Class
