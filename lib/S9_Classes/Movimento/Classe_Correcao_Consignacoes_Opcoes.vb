Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

Namespace Outros.Correcao_Erros.Correcao_Consignacoes

    ''' <summary>
    ''' The operations of the consignment correction: of the consignment, of its effectivation (sale or purchase) and of
    ''' its return. Alterar_Tipo_Operacao takes the defaults the consignment settlement of that side keeps.
    ''' </summary>
    Public Class Classe_Correcao_Consignacoes_Opcoes

        Public ReadOnly Property Detalhe_Operacao_Consignacao As New Detalhes_Sub_Tabela(Of Operacoes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
        Public ReadOnly Property Detalhe_Operacao_Efetivacao As New Detalhes_Sub_Tabela(Of Operacoes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
        Public ReadOnly Property Detalhe_Operacao_Devolucao As New Detalhes_Sub_Tabela(Of Operacoes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

        Public Sub Alterar_Tipo_Operacao(Entrada_Saida As Enumerador.Tipos_Operacao)
            Dim Configuracoes As New Classe_Consignacao_Configuracoes(Entrada_Saida)
            Detalhe_Operacao_Consignacao.Valor_Salvar = Padrao(Configuracoes.Detalhe_Operacao_Consignacao)
            Detalhe_Operacao_Efetivacao.Valor_Salvar = Padrao(Configuracoes.Detalhe_Operacao_Compra_Venda)
            Detalhe_Operacao_Devolucao.Valor_Salvar = Padrao(Configuracoes.Detalhe_Operacao_Devolucao)
        End Sub

        Private Shared Function Padrao(Detalhe As Detalhes_Sub_Tabela) As Object
            Dim Ordem = Classe_Consignacao_Configuracoes.Ordem(Detalhe)
            Return If(Ordem = 0, Nothing, CObj(Ordem))
        End Function

    End Class

End Namespace
