Imports System.Windows.Threading
Imports S9_Classes

Partial Public Class Tela_Conta_Caderno_Lancamento_Buscas
End Class
