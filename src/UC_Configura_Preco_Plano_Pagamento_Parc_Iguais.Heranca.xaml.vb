' Sets UserControl as the base type; the body declares no members.
Imports System.Windows
Imports System.Windows.Controls
Public Class UC_Configura_Preco_Plano_Pagamento_Parc_Iguais
   Inherits UserControl

End Class
