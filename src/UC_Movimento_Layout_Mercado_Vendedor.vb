Imports System.Windows.Controls
Imports System.Windows
Imports S9_Classes
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes

Partial Public Class UC_Movimento_Layout_Mercado_Vendedor : Inherits UserControl

End Class
