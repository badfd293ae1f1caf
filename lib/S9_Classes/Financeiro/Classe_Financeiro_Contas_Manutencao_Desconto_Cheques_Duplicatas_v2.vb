Imports S9_Ambiente.Enumerador.Financeiro

''' <summary>
''' The cheques and invoices discounted at a bank: they become discounted (DESCONTADO, the situation the return
''' of discounted titles takes), with the bank as their discount supplier, and the bank's charges (Valor_Taxa_Reais;
''' Valor_Taxa_Porcentagem is the same in percent of the titles) are taken off what the bank pays for them.
''' </summary>
Public Class Classe_Financeiro_Contas_Manutencao_Desconto_Cheques_Duplicatas_v2
    Inherits Classe_Financeiro_Contas_Manutencao_Desconto_Custodia_v2

    Public Sub New(Tipo_RecPag As Pagar_Receber, Tela_Origem As Tela_De_Origem)
        MyBase.New(Tipo_RecPag, Tela_Origem)
    End Sub

    Private _Permissoes As Permissoes_Desconto_Cheques_Duplicatas

    ''' <summary>How the employee logged in may take the discount (read on first use).</summary>
    Public ReadOnly Property Permissoes As Permissoes_Desconto_Cheques_Duplicatas
        Get
            If _Permissoes Is Nothing Then
                _Permissoes = New Permissoes_Desconto_Cheques_Duplicatas(If(S9_Ambiente.Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem)))
            End If
            Return _Permissoes
        End Get
    End Property

    ''' <summary>
    ''' Discounts the titles chosen at the bank (Validar_Dados first): they become discounted accounts of the bank, and
    ''' what the bank pays for them, less its charges (the payment screen's Formas_Recebimento_Pagamento, whose discount
    ''' they are), is written as its settlement with its bank entry. True when they were written. Abrir_Modal_Senha is
    ''' the screen's concern.
    ''' </summary>
    Public Overrides Function Receber(clientes_Select As IEnumerable, Optional Abrir_Modal_Senha As Boolean = False) As Task(Of Boolean)
        Return Enviar_Ao_Banco(clientes_Select, Situacao_Conta.DESCONTADO, "Tarifa de desconto de títulos", Formas_Recebimento_Pagamento)
    End Function

    ''' <summary>
    ''' A new settlement (Formas_Recebimento_Pagamento) for the discount of the titles given: what the bank pays for them,
    ''' its charges (Valor_Taxa_Reais) taken off as its discount. Nothing of an earlier settlement carries into it.
    ''' </summary>
    Public Sub Preparar_Recebimento(Titulos As IEnumerable)
        Formas_Recebimento_Pagamento = Nothing
        Formas_Recebimento_Pagamento.Insere_Conta_Forma_Pagamento(Titulos)
        Formas_Recebimento_Pagamento.Desconto = Valor_Taxa_Reais
    End Sub

    ''' <summary>Clears the discount being typed (bank, account, charges, simulation).</summary>
    Public Sub Limpar_Propriedades()
        Detalhe_Cli_For.Inicializar()
        Detalhe_Conta_Bancaria.Inicializar()
        Detalhe_Plano_Contas3_Conta_Pagar.Inicializar()
        Valor_Taxa_Reais = 0
        Valor_Taxa_Porcentagem = 0
        Valor_Total = 0
        Simulador.Limpar_Propriedades()
    End Sub

End Class
