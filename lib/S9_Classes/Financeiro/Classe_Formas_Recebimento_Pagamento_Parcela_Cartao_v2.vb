Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The card slips of a settlement: Adicionar_Cartao divides Valor into Quantidade_Parcelas installments of the card
''' administrator chosen (Detalhe_Cartao). When the administrator has branch ranges (Faixas_Cartao), the range of
''' the branch holding that many installments gives the fee of each and the days it takes to pay the first and the
''' next ones; with none, the installments fall due monthly from a month after Data_Inicial (today when empty).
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
    ''' <summary>The kind the screen gave the slips (Tipo_Conta before any administrator's), kept for an administrator with none.</summary>
    Private _Tipo_Conta_Tela As Tipos_Conta?
    Public Property Cartoes_Maxima_Parcelas As Integer = 12
    Public Property Permite_Cartao_Credito As Boolean = True
    Public Property Permite_Cartao_Debito As Boolean = True
    Public Property Permite_Cartao_Convenio As Boolean = True
    ''' <summary>The kind of card cannot be changed on the screen.</summary>
    Public Property Fixar_Tipo_Cartao As Boolean
    ''' <summary>The customer of the slips is shown and asked for.</summary>
    Public Property Exibe_Cli_For As Boolean
    Public Property Numero_Cartao As String
    ''' <summary>The branch the sale is made in (the current one).</summary>
    Public Property Ordem_Filial As Integer
    ''' <summary>The branch ranges of the administrator chosen (read when it is chosen).</summary>
    Public Property Faixas_Cartao As New List(Of Administradoras_Cartao_Filial_Conta)

    Public Sub New(Tipo_RecPag As Pagar_Receber)
        MyBase.New(Tipo_RecPag)
        Tipo_Intervalo = Unidade_Medida_Intervalo.Meses
        Intervalo_Parcelas = 1
        If Ambiente.Filial_Atual.Instancia IsNot Nothing Then Ordem_Filial = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
        AddHandler Detalhe_Cartao.Valor_SalvarChanged, AddressOf Carregar_Faixas
    End Sub

    ''' <summary>Reads the branch ranges of the administrator chosen; unless the screen fixes the kind, the slips take his kind of card (Tipo), or the screen's when he has none.</summary>
    Private Sub Carregar_Faixas()
        Dim Administradora = CInt(Val(If(Detalhe_Cartao.Valor_Salvar, 0)))
        If Administradora = 0 OrElse String.IsNullOrWhiteSpace(Conexao) Then
            Faixas_Cartao = New List(Of Administradoras_Cartao_Filial_Conta)
            Exit Sub
        End If
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Faixas_Cartao = Contexto.Set(Of Administradoras_Cartao_Filial_Conta)().Where(Function(F) F.Ordem_Administradora_Cartao = Administradora).ToList()
            If Not Fixar_Tipo_Cartao Then
                Dim Tipo = Contexto.Set(Of Administradoras_Cartao)().Where(Function(A) A.Ordem = Administradora).Select(Function(A) A.Tipo).FirstOrDefault()
                If Not _Tipo_Conta_Tela.HasValue Then _Tipo_Conta_Tela = Tipo_Conta
                Tipo_Conta = Classe_Administradora_Cartoes.Tipos_Cartao.Where(Function(T) Classe_Financeiro_Contas_Filtros_v2.Codigo(T) = Tipo).DefaultIfEmpty(_Tipo_Conta_Tela.Value).First()
            End If
        End Using
    End Sub

    ''' <summary>True when the kind of card of Tipo_Conta is not allowed here.</summary>
    Private ReadOnly Property Tipo_Cartao_Nao_Aceito As Boolean
        Get
            Select Case Tipo_Conta
                Case Tipos_Conta.Cart_o_de_Cr_dito : Return Not Permite_Cartao_Credito
                Case Tipos_Conta.Cart_o_de_D_bito : Return Not Permite_Cartao_Debito
                Case Tipos_Conta.Cart_o_de_Conv_nio : Return Not Permite_Cartao_Convenio
                Case Else : Return Not (Permite_Cartao_Credito OrElse Permite_Cartao_Debito OrElse Permite_Cartao_Convenio)
            End Select
        End Get
    End Property

    ''' <summary>Raised by Adicionar_Cartao(True) when the card chosen is blocked in the branch for that many installments.</summary>
    Public Event Cartao_Atual_Bloqueado()

    ''' <summary>The card chosen has a range of the branch for Quantidade_Parcelas installments, and every such range is blocked.</summary>
    Private Function Bloqueado_Na_Filial() As Boolean
        If Faixas_Cartao Is Nothing Then Return False
        Dim Da_Filial = Faixas_Cartao.Where(Function(C) C.Ordem_Filial = Ordem_Filial AndAlso Not C.Inativa AndAlso
                                                        C.Parcela_Minima <= Quantidade_Parcelas AndAlso Quantidade_Parcelas <= C.Parcela_Maxima).ToList()
        Return Da_Filial.Count > 0 AndAlso Da_Filial.All(Function(C) C.Bloqueado)
    End Function

    ''' <summary>
    ''' Adds the slips typed: Valor in Quantidade_Parcelas installments (one for debit cards). With branch ranges,
    ''' the range of Ordem_Filial holding that many installments gives each its fee (Taxa_Adm % of it plus
    ''' Valor_Fixo) and its due date (Dias_Pagar_Primeira_Parc after Data_Inicial, then Dias_Pagar_Demais_Parc
    ''' more each); without ranges they fall due monthly from a month after Data_Inicial. Raises
    ''' Campo_Obrigatorio_Branco for a missing value or card, Valor_Fora_Limites past Cartoes_Maxima_Parcelas,
    ''' Campo_Incorreto when the kind of card is not allowed or no range of the branch holds that many installments.
    ''' With Avisar_Bloqueio, a card blocked in the branch adds nothing and raises Cartao_Atual_Bloqueado instead.
    ''' </summary>
    Public Sub Adicionar_Cartao(Optional Avisar_Bloqueio As Boolean = False)
        If Tipo_Conta = Tipos_Conta.Cart_o_de_D_bito Then Quantidade_Parcelas = 1
        Validar_Parcelas(If(Configuracoes Is Nothing, Cartoes_Maxima_Parcelas, Math.Min(Cartoes_Maxima_Parcelas, Configuracoes.Cartoes_Maxima_Parcelas)))
        If Detalhe_Cartao.Valor_Salvar Is Nothing OrElse Val(Detalhe_Cartao.Valor_Salvar) = 0 Then Throw New Campo_Obrigatorio_Branco("Cartão")
        If Tipo_Cartao_Nao_Aceito Then Throw New Campo_Incorreto("Cartão", "Este tipo de cartão não é aceito aqui.")
        If Avisar_Bloqueio AndAlso Bloqueado_Na_Filial() Then
            RaiseEvent Cartao_Atual_Bloqueado()
            Exit Sub
        End If
        If Tipo_RecPag = Pagar_Receber.Receber Then Verificar_Permissoes(Tipo_Conta)

        Dim Faixa As Administradoras_Cartao_Filial_Conta = Nothing
        If Faixas_Cartao IsNot Nothing AndAlso Faixas_Cartao.Count > 0 Then
            Faixa = Classe_Administradora_Cartoes_Filial.Configuracao_Para(Faixas_Cartao, Ordem_Filial, Quantidade_Parcelas)
            If Faixa Is Nothing Then Throw New Campo_Incorreto("Qtde.", "Este cartão não aceita " & Quantidade_Parcelas & " parcela(s) nesta filial.")
        End If

        Dim Inicio = Data_Inicial
        Data_Inicial = If(Inicio, Date.Today).Date.AddMonths(1)
        Try
            Dim Vencimento = If(Inicio, Date.Today).Date
            For Each Parcela In Gerar_Parcelas(Tipo_Conta)
                Parcela.Ordem_Administradora_Cartao = CInt(Val(Detalhe_Cartao.Valor_Salvar))
                Parcela.Cartao_Numero = Numero_Cartao
                Parcela.Ordem_Cli_For = CInt(Val(If(Detalhe_Cliente.Valor_Salvar, 0)))
                If Faixa IsNot Nothing Then
                    Vencimento = Vencimento.AddDays(If(Parcela.Numero_Parcela = 1, Faixa.Dias_Pagar_Primeira_Parc, Faixa.Dias_Pagar_Demais_Parc))
                    Parcela.Data_Vencimento = Vencimento
                    Parcela.Valor_Taxa = Math.Round(Parcela.Valor * Faixa.Taxa_Adm / 100D + Faixa.Valor_Fixo, 2, MidpointRounding.AwayFromZero)
                End If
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
