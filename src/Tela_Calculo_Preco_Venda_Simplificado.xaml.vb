' Sets JaltaRioTela_Acoplavel as the base type; the body declares no members.
Imports System.Windows
Imports S9_Classe_Dados
Imports JaltaRioControls

Public Class Tela_Calculo_Preco_Venda_Simplificado
   Inherits JaltaRioTela_Acoplavel

End Class
