' The entry-side table swap, which only forwards the parent entry screen to
' UC_Movimento_Troca_Tabela.
Imports System.Windows

Public Class UC_Movimento_Troca_Tabela_Entrada
    Inherits UC_Movimento_Troca_Tabela
    Public Sub New(ByVal Tela_Pai As Tela_Movimento_Entrada)
        MyBase.New(Tela_Pai)
    End Sub
End Class
