Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The card slips of a settlement: Adicionar_Cartao divides Valor into Quantidade_Parcelas monthly installments of
''' the card administrator chosen (Detalhe_Cartao), the first due a month after Data_Inicial (today when empty).
''' </summary>
Public Class Classe_Formas_Recebimento_Pagamento_Parcela_Cartao_v2
    Inherits Classe_Formas_Recebimento_Pagamento_Parcela_v2

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For, Financeiro_Formas_Recebimento_Pagamento_Contas_v2)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cartao As New Detalhes_Sub_Tabela(Of Administradoras_Cartao, Financeiro_Formas_Recebimento_Pagamento_Contas_v2)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The kind the slips are entered as (credit, debit, voucher card, or cards in general).</summary>
    Public Property Tipo_Conta As Tipos_Conta = Tipos_Conta.Cartoes
    Public Property Cartoes_Maxima_Parcelas As Integer = 12
    Public Property Permite_Cartao_Credito As Boolean = True
    Public Property Permite_Cartao_Debito As Boolean = True
    Public Property Permite_Cartao_Convenio As Boolean = True
    ''' <summary>The kind of card cannot be changed on the screen.</summary>
    Public Property Fixar_Tipo_Cartao As Boolean
    ''' <summary>The customer of the slips is shown and asked for.</summary>
    Public Property Exibe_Cli_For As Boolean
    Public Property Numero_Cartao As String

    Public Sub New(Tipo_RecPag As Pagar_Receber)
        MyBase.New(Tipo_RecPag)
        Tipo_Intervalo = Unidade_Medida_Intervalo.Meses
        Intervalo_Parcelas = 1
    End Sub

    ''' <summary>True when the kind of card of Tipo_Conta is not allowed here.</summary>
    Public ReadOnly Property Cartao_Atual_Bloqueado As Boolean
        Get
            Select Case Tipo_Conta
                Case Tipos_Conta.Cart_o_de_Cr_dito : Return Not Permite_Cartao_Credito
                Case Tipos_Conta.Cart_o_de_D_bito : Return Not Permite_Cartao_Debito
                Case Tipos_Conta.Cart_o_de_Conv_nio : Return Not Permite_Cartao_Convenio
                Case Else : Return Not (Permite_Cartao_Credito OrElse Permite_Cartao_Debito OrElse Permite_Cartao_Convenio)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Adds the slips typed: Valor in Quantidade_Parcelas monthly installments (one for debit cards), the first a
    ''' month after Data_Inicial. Raises Campo_Obrigatorio_Branco for a missing value or card, Valor_Fora_Limites
    ''' past Cartoes_Maxima_Parcelas, Campo_Incorreto when the kind of card is not allowed.
    ''' </summary>
    Public Sub Adicionar_Cartao()
        If Tipo_Conta = Tipos_Conta.Cart_o_de_D_bito Then Quantidade_Parcelas = 1
        Validar_Parcelas(If(Configuracoes Is Nothing, Cartoes_Maxima_Parcelas, Math.Min(Cartoes_Maxima_Parcelas, Configuracoes.Cartoes_Maxima_Parcelas)))
        If Detalhe_Cartao.Valor_Salvar Is Nothing OrElse Val(Detalhe_Cartao.Valor_Salvar) = 0 Then Throw New Campo_Obrigatorio_Branco("Cartão")
        If Cartao_Atual_Bloqueado Then Throw New Campo_Incorreto("Cartão", "Este tipo de cartão não é aceito aqui.")

        Dim Inicio = Data_Inicial
        Data_Inicial = If(Inicio, Date.Today).Date.AddMonths(1)
        Try
            For Each Parcela In Gerar_Parcelas(Tipo_Conta)
                Parcela.Ordem_Administradora_Cartao = CInt(Val(Detalhe_Cartao.Valor_Salvar))
                Parcela.Cartao_Numero = Numero_Cartao
                Parcela.Ordem_Cli_For = CInt(Val(If(Detalhe_Cliente.Valor_Salvar, 0)))
            Next
        Finally
            Data_Inicial = Inicio
        End Try
        Limpar_Propriedades()
    End Sub

    ''' <summary>Takes the slips given out of the list.</summary>
    Public Sub Remove_Cartoes(Cartoes As IEnumerable(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2))
        Remover_Contas(Cartoes)
    End Sub

End Class
