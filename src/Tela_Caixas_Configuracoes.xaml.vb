Imports System.Data.Entity
Imports System.Security.Cryptography
Imports System.Windows.Markup
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Recursos

''' <summary>
''' Code-behind for the XAML UserControl; the XAML generates its named control fields.
''' </summary>
Public Class Tela_Caixas_Configuracoes

End Class
