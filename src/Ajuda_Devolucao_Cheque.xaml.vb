' Declares the class behind a XAML view, adding no members or behavior.
Imports S9_Funcoes.Modulo_Animacoes
Imports System.Windows.Forms
Imports S9_Funcoes.Animacoes
Imports EntityFramework.S9_EntityFramework
Imports EntityFramework.Modulos
Imports EntityFramework.Extensoes

Public Class Ajuda_Devolucao_Cheque

End Class
