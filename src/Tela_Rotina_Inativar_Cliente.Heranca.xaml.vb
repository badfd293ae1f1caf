Imports System.Windows
Imports System.Windows.Controls
Imports S9_Excecao.Excecoes
Imports S9_Excecao
Imports S9_Funcoes
Imports JaltaRioControls

Partial Public Class Tela_Rotina_Inativar_Cliente
    Inherits JaltaRioTela_Acoplavel

End Class
