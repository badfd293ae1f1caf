' Sets UserControl as the base type; the class body declares no members.
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Excecao
Public Class UC_Remarcacao_Preco_Lista_Produtos
   Inherits UserControl

End Class
