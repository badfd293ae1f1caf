Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRioControls
Imports S9_Classe_Dados

Partial Public Class Tela_Remarcacao_Preco
   Inherits JaltaRioTela_Acoplavel
   Implements ITela_Edicao_Local

End Class
