Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_Fontes
Imports S9_Funcoes

Partial Public Class Tela_Rel_Limite_Credito
End Class
