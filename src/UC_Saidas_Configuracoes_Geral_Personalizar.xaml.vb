Imports System.Windows.Controls

''' <summary>
''' The code-behind is empty. The five 40-pixel bordered areas are defined entirely in the XAML.
''' </summary>
Public Class UC_Saidas_Configuracoes_Geral_Personalizar

End Class
