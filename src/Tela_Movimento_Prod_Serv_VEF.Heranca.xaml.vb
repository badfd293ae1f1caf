' Fixes JaltaRioTela_Acoplavel as the base class of Tela_Movimento_Prod_Serv_VEF; this part
' declares no members.
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Excecao
Imports S9_Excecao.Excecoes
Imports JaltaRioControls

Public Class Tela_Movimento_Prod_Serv_VEF
    Inherits JaltaRioTela_Acoplavel

End Class
