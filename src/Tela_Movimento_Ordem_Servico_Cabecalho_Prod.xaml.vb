' Declares a WPF user control class that adds no members of its own to UserControl.
Imports System.Windows.Controls
Imports S9_Excecao
Imports S9_Recursos
Imports S9_Funcoes
Imports S9_Ambiente

Public Class Tela_Movimento_Ordem_Servico_Cabecalho_Prod
    Inherits UserControl

End Class
