' Operation swap control for exit movements. It supplies the exit operations controller, can act
' as a new-operation picker, and limits the operation search to the configured types.
Imports S9_Classes

Public Class UC_Movimento_Troca_Operacao_Saida
    Inherits OperationSwapControl

    Sub New(ByVal Tela_Pai As ITela_Movimento)
        MyBase.New(Tela_Pai)
    End Sub

    ''' <summary>
    ''' With Nova_Operacao True, the control is relabelled as a picker and the flag is set; with
    ''' False, it behaves like the first constructor.
    ''' </summary>
    Sub New(ByVal Tela_Pai As ITela_Movimento, ByVal Nova_Operacao As Boolean)
        Me.New(Tela_Pai)
        If Nova_Operacao = True Then

            Cab_Nome.Text = "Nova Operação"
            Me.B_Trocar.Content = "Selecionar"

            Me.Nova_Operacao = Nova_Operacao
        End If
    End Sub

    Public Overrides Function Instancia_Controlador_Operacoes() As Classe_Operacoes_Movimento
        Return New Classe_Operacoes_Movimento_Saida
    End Function

    Protected Overrides Function Monta_Filtro_Detalhe_Operacao() As System.Linq.Expressions.Expression(Of System.Func(Of S9_Classe_Dados.Operacoes, Boolean))

        ' When allowed types are configured, the filter keeps operations with a positive Ordem, an
        ' allowed Tipo and this movement's entry/exit code, which is read once beforehand. An
        ' empty list falls back to the base filter.
        If Me.Controlador_Movimento.Configuracoes_Movimento.Lista_Operacoes_Permitidas.Any = True Then
            Dim CodigoEntradaSaida As String = JaltaRio_Funcoes.Ler_Codigo(Me.Controlador_Movimento.Entrada_Saida_Enum)

            Return Function(F As S9_Classe_Dados.Operacoes) F.Ordem > 0 And Me.Controlador_Movimento.Configuracoes_Movimento.Lista_Operacoes_Permitidas.Contains(F.Tipo) And F.Entrada_Saida = CodigoEntradaSaida

        Else
            Return MyBase.Monta_Filtro_Detalhe_Operacao()
        End If

    End Function

End Class
