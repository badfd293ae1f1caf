Imports System.Printing
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados


Partial Public Class Tela_Configura_Preco
   Inherits UserControl
   Implements ITela_Edicao_Local

End Class
