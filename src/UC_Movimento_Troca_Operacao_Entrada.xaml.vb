' The entry-side operation swap, which differs from OperationSwapControl only by supplying a
' Classe_Operacoes_Movimento_Entrada, a new one on each call, as its operations controller.
Imports System.Windows
Imports S9_Classes
Imports S9_Classe_Dados
Imports System.Data.Entity

Public Class UC_Movimento_Troca_Operacao_Entrada
    Inherits OperationSwapControl

#Region "Construtor"
    Public Sub New(ByVal Tela_Pai As Tela_Movimento_Entrada)
        MyBase.New(Tela_Pai)
    End Sub
#End Region

#Region "Função"
    Public Overrides Function Instancia_Controlador_Operacoes() As S9_Classes.Classe_Operacoes_Movimento
        Return New Classe_Operacoes_Movimento_Entrada

    End Function

#End Region

End Class
