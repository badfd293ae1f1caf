Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados

Partial Public Class Tela_Imprime_Preco
   Inherits UserControl
   Implements ITela_Edicao_Local

End Class
