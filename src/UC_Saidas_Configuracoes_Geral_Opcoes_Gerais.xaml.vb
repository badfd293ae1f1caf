Imports System.Windows.Controls
Imports S9_Classes

''' <summary>
''' Each control becomes a field named by its XAML x:Name, so renaming one in the XAML renames it
''' here.
''' </summary>
Public Class UC_Saidas_Configuracoes_Geral_Opcoes_Gerais

End Class
