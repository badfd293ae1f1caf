' Sets UserControl as the base type; the body declares no members.
Imports System.Windows
Imports System.Windows.Controls
Public Class UC_Calculo_Preco_Venda_Completo_Selecoes
   Inherits UserControl

End Class
