' Sets JaltaRioTela_Acoplavel as the base type; the body declares no members.
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRioControls
Public Class Tela_Alteracao_Preco
   Inherits JaltaRioTela_Acoplavel

End Class
