' Narrows the entry operation swap to purchase operations. It does this by replacing the detail
' filter with an expression over Operacoes built from the Compra code and the current movement's
' entry/exit code.
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports JaltaRio_Funcoes

Public Class UC_Movimento_Troca_Operacao_Entrada_Transformar_Pedido
    Inherits UC_Movimento_Troca_Operacao_Entrada
    Public Sub New(ByVal Tela_Pai As Tela_Movimento_Entrada)
        MyBase.New(Tela_Pai)
    End Sub
    Protected Overrides Function Monta_Filtro_Detalhe_Operacao() As System.Linq.Expressions.Expression(Of System.Func(Of S9_Classe_Dados.Operacoes, Boolean))
        ' Both codes are read into local strings first, so the returned expression only captures
        ' plain values.
        Dim TipoCodigo As String = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Entrada.Compra))
        Dim EntradaSaidaCodigo As String = CStr(Ex_Enumeradores.Ler_Codigo(Controlador_Movimento.Entrada_Saida_Enum))
        ' Keeps only purchase operations with a positive Ordem whose entry/exit code matches
        ' the current movement.
        Return Function(F) F.Ordem > 0 And
                                    TipoCodigo = F.Tipo And
                                     F.Entrada_Saida = EntradaSaidaCodigo
    End Function
End Class
