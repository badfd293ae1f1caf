' Fiscal start step for an outgoing movement. The constructor forwards every argument to the base,
' except that the ICMS model code takes the place of Cod_Modelo_Nota. Valida_Operacao_Fiscal
' rejects a Venda operation that does not move money by clearing the chosen operation and showing
' an error on the Operacao field. Verifica_Conexao_Base_Dados switches the controllers to the
' offline connection when the main one is unreachable and an offline string is configured.
Imports JaltaRio_Funcoes
Imports S9_Classes

Public Class UC_Movimento_Inicio_Fiscal
    Inherits UC_Movimento_Inicio_Saida
    Sub New(Tela_Pai As Tela_Movimento_Saida, Ordem_Operacao_Inicial As Integer, Ordem_Cliente_Inicial As Long, Ordem_Vendedor_Inicial As Integer, Ordem_Tabela_Inicial As Integer, Ordem_Vendedor2_Inicial As Integer, Ordem_Comissionado_Inicial As Integer, Cod_Modelo_Nota As String, Cod_Indicador_Presencial As String)
        MyBase.New(Tela_Pai, Ordem_Operacao_Inicial, Ordem_Cliente_Inicial, Ordem_Vendedor_Inicial, Ordem_Tabela_Inicial, Ordem_Vendedor2_Inicial, Ordem_Comissionado_Inicial, Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Tipo_Modelo_Nota.ICMS), Cod_Indicador_Presencial)
    End Sub

    Protected Overrides Sub Valida_Operacao_Fiscal()
        ' The check fails only when Tipo equals the Venda code and Movimenta_Dinheiro is false;
        ' And evaluates both operands.
        If Controlador_Movimento.Controlador_Operacoes.Linha.Tipo = Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.Venda) _
            And Not Controlador_Movimento.Controlador_Operacoes.Linha.Movimenta_Dinheiro Then
            Resetar_Operacao("Operação de Venda selecionada não efetiva financeiro.")
        End If
    End Sub

    Private Sub Resetar_Operacao(Mensagem As String)
        ' Clears the operation row and its code, name, type and order so no stale choice remains,
        ' then puts the message on the field and focuses it.
        Controlador_Movimento.Controlador_Operacoes.Nova_Linha()
        Codigo_Operacao = ""
        Nome_Operacao = ""
        Tipo_Operacao = ""
        _Ordem_Operacao = 0

        Operacao.Mensagem_Erro = Mensagem

        Operacao.Focus()
    End Sub

    Protected Overrides Sub Verifica_Conexao_Base_Dados()
        ' Once the offline flag is set this whole check is skipped, so the switch happens at most
        ' once. If no offline string is configured, the main connection stays in use.
        If Not S9_Ambiente.Ambiente.Sistema.Instancia.Utilizando_Base_Offline Then
            If Not Controlador_Movimento.Existe_Conexao(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9) Then
                If Not String.IsNullOrEmpty(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9_Offline) Then
                    S9_Ambiente.Ambiente.Sistema.Instancia.Utilizando_Base_Offline = True
                    Controlador_Movimento.Trocar_Conexao_Controladores(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9_Offline)
                End If
            End If
        End If
    End Sub

End Class
