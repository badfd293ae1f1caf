Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Utilitarios_Dados
Imports S9_Funcoes

Partial Public Class Tela_Meta_Vendas
   Inherits UserControl
   Implements ITela_Edicao_Local

End Class
