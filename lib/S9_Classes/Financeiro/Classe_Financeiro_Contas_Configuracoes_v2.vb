Imports System.Globalization
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The settings of a finance screen (Tela_Origem, payables or receivables), kept per branch by
''' Classe_Configuracoes_Filtros: which forms of payment it accepts, whether partial or larger payments, change
''' and its turning into credit are allowed, the limits of interest, fine and discount (percent of the accounts),
''' cheque, card and installment limits and defaults (0 days or installments: no limit), and the level 3 accounts entries are posted to (Detalhe_Plano_Contas3_*). A setting never
''' stored has its default. Carregar_Configuracoes_Anteriores reads the stored ones, Salvar_Configuracoes writes
''' them, Cancela_Alteracoes goes back to the ones last read or written.
''' </summary>
Public Class Classe_Financeiro_Contas_Configuracoes_v2
    Inherits BindableBase

    Private ReadOnly _Nome_Tela As String
    Private ReadOnly _Valores As New Dictionary(Of String, Object)
    Private _Valores_Gravados As New Dictionary(Of String, Object)
    Private _Carregado As Boolean

    Public ReadOnly Property Tipo_RecPag As Pagar_Receber
    Public ReadOnly Property Tela_Origem As Tela_De_Origem

    Public Sub New(Tipo_RecPag As Pagar_Receber, Tela_Origem As Tela_De_Origem)
        Me.Tipo_RecPag = Tipo_RecPag
        Me.Tela_Origem = Tela_Origem
        _Nome_Tela = "FINANCEIRO_" & Tela_Origem.ToString().ToUpper() & "_" & Tipo_RecPag.ToString().ToUpper()
    End Sub

    ''' <summary>The accounts of installments and cheques received; a screen may put one offering only some accounts.</summary>
    Public Property Detalhe_Plano_Contas3_Recebimento_Parcelamento As Detalhes_Sub_Tabela(Of View_Plano_Contas3) = Novo_Detalhe_View()
    Public Property Detalhe_Plano_Contas3_Recebimento_Cheque As Detalhes_Sub_Tabela(Of View_Plano_Contas3) = Novo_Detalhe_View()
    Public ReadOnly Property Detalhe_Plano_Contas3_Recebimento_Cartao As Detalhes_Sub_Tabela(Of Plano_Contas3, Detalhe_Sub_Tabela_Padrao) = Novo_Detalhe()
    Public ReadOnly Property Detalhe_Plano_Contas3_RecDesp As Detalhes_Sub_Tabela(Of Plano_Contas3, Detalhe_Sub_Tabela_Padrao) = Novo_Detalhe()
    Public ReadOnly Property Detalhe_Plano_Contas3_Debito As Detalhes_Sub_Tabela(Of Plano_Contas3, Detalhe_Sub_Tabela_Padrao) = Novo_Detalhe()
    Public ReadOnly Property Detalhe_Plano_Contas3_Taxa As Detalhes_Sub_Tabela(Of Plano_Contas3, Detalhe_Sub_Tabela_Padrao) = Novo_Detalhe()
    Public ReadOnly Property Detalhe_Plano_Contas3_Troco As Detalhes_Sub_Tabela(Of Plano_Contas3, Detalhe_Sub_Tabela_Padrao) = Novo_Detalhe()

    Private Shared Function Novo_Detalhe() As Detalhes_Sub_Tabela(Of Plano_Contas3, Detalhe_Sub_Tabela_Padrao)
        Return New Detalhes_Sub_Tabela(Of Plano_Contas3, Detalhe_Sub_Tabela_Padrao)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    End Function

    Private Shared Function Novo_Detalhe_View() As Detalhes_Sub_Tabela(Of View_Plano_Contas3)
        Return New Detalhes_Sub_Tabela(Of View_Plano_Contas3)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    End Function

    Private Function Detalhes() As Dictionary(Of String, Detalhes_Sub_Tabela)
        Return New Dictionary(Of String, Detalhes_Sub_Tabela) From {{"PLANO_CONTAS3_RECEBIMENTO_PARCELAMENTO", Detalhe_Plano_Contas3_Recebimento_Parcelamento}, {"PLANO_CONTAS3_RECEBIMENTO_CHEQUE", Detalhe_Plano_Contas3_Recebimento_Cheque}, {"PLANO_CONTAS3_RECEBIMENTO_CARTAO", Detalhe_Plano_Contas3_Recebimento_Cartao}, {"PLANO_CONTAS3_RECDESP", Detalhe_Plano_Contas3_RecDesp}, {"PLANO_CONTAS3_DEBITO", Detalhe_Plano_Contas3_Debito}, {"PLANO_CONTAS3_TAXA", Detalhe_Plano_Contas3_Taxa}, {"PLANO_CONTAS3_TROCO", Detalhe_Plano_Contas3_Troco}}
    End Function

#Region "Valores"
    ''' <summary>The value of the setting, or Padrao when it was never set nor stored.</summary>
    Private Function Valor(Nome As String, Padrao As Object) As Object
        Dim Atual As Object = Nothing
        If _Valores.TryGetValue(Nome, Atual) AndAlso Atual IsNot Nothing Then Return Atual
        Return Padrao
    End Function

    Private Sub Definir(Nome As String, value As Object)
        _Valores(Nome) = value
        Envia_Propriedade_Alterada(Nome)
    End Sub

    ''' <summary>The revenue or expense account entries of the screen go to when none is chosen.</summary>
    Public Property Plano_Contas_Receita_Despesa_Padrao As Plano_Contas3_Fixos
        Get
            Return CType(CInt(Valor("Plano_Contas_Receita_Despesa_Padrao", CInt(Plano_Contas3_Fixos.CLIENTES))), Plano_Contas3_Fixos)
        End Get
        Set(value As Plano_Contas3_Fixos)
            Definir("Plano_Contas_Receita_Despesa_Padrao", CInt(value))
        End Set
    End Property

    Public Property Permite_Dinheiro As Boolean
        Get
            Return CBool(Valor("Permite_Dinheiro", True))
        End Get
        Set(value As Boolean)
            Definir("Permite_Dinheiro", value)
        End Set
    End Property

    Public Property Permite_Cheque As Boolean
        Get
            Return CBool(Valor("Permite_Cheque", True))
        End Get
        Set(value As Boolean)
            Definir("Permite_Cheque", value)
        End Set
    End Property

    Public Property Permite_Cheque_Pre As Boolean
        Get
            Return CBool(Valor("Permite_Cheque_Pre", True))
        End Get
        Set(value As Boolean)
            Definir("Permite_Cheque_Pre", value)
        End Set
    End Property

    Public Property Permite_Cheque_Cliente As Boolean
        Get
            Return CBool(Valor("Permite_Cheque_Cliente", True))
        End Get
        Set(value As Boolean)
            Definir("Permite_Cheque_Cliente", value)
        End Set
    End Property

    Public Property Permite_Cartao_Credito As Boolean
        Get
            Return CBool(Valor("Permite_Cartao_Credito", True))
        End Get
        Set(value As Boolean)
            Definir("Permite_Cartao_Credito", value)
        End Set
    End Property

    Public Property Permite_Cartao_Debito As Boolean
        Get
            Return CBool(Valor("Permite_Cartao_Debito", True))
        End Get
        Set(value As Boolean)
            Definir("Permite_Cartao_Debito", value)
        End Set
    End Property

    Public Property Permite_Cartao_Convenio As Boolean
        Get
            Return CBool(Valor("Permite_Cartao_Convenio", True))
        End Get
        Set(value As Boolean)
            Definir("Permite_Cartao_Convenio", value)
        End Set
    End Property

    Public Property Permite_Carteira As Boolean
        Get
            Return CBool(Valor("Permite_Carteira", True))
        End Get
        Set(value As Boolean)
            Definir("Permite_Carteira", value)
        End Set
    End Property

    Public Property Permite_Boleto As Boolean
        Get
            Return CBool(Valor("Permite_Boleto", True))
        End Get
        Set(value As Boolean)
            Definir("Permite_Boleto", value)
        End Set
    End Property

    Public Property Permite_Carne As Boolean
        Get
            Return CBool(Valor("Permite_Carne", True))
        End Get
        Set(value As Boolean)
            Definir("Permite_Carne", value)
        End Set
    End Property

    Public Property Permite_Parcelamento As Boolean
        Get
            Return CBool(Valor("Permite_Parcelamento", True))
        End Get
        Set(value As Boolean)
            Definir("Permite_Parcelamento", value)
        End Set
    End Property

    Public Property Permite_Conta_Bancaria As Boolean
        Get
            Return CBool(Valor("Permite_Conta_Bancaria", True))
        End Get
        Set(value As Boolean)
            Definir("Permite_Conta_Bancaria", value)
        End Set
    End Property

    Public Property Permite_Credito As Boolean
        Get
            Return CBool(Valor("Permite_Credito", True))
        End Get
        Set(value As Boolean)
            Definir("Permite_Credito", value)
        End Set
    End Property

    Public Property Permite_Vale As Boolean
        Get
            Return CBool(Valor("Permite_Vale", True))
        End Get
        Set(value As Boolean)
            Definir("Permite_Vale", value)
        End Set
    End Property

    Public Property Permite_Conta_Caderno As Boolean
        Get
            Return CBool(Valor("Permite_Conta_Caderno", True))
        End Get
        Set(value As Boolean)
            Definir("Permite_Conta_Caderno", value)
        End Set
    End Property

    Public Property Permite_Troca_Produto As Boolean
        Get
            Return CBool(Valor("Permite_Troca_Produto", True))
        End Get
        Set(value As Boolean)
            Definir("Permite_Troca_Produto", value)
        End Set
    End Property

    Public Property Permite_Lancamento_Nao_Identificado As Boolean
        Get
            Return CBool(Valor("Permite_Lancamento_Nao_Identificado", True))
        End Get
        Set(value As Boolean)
            Definir("Permite_Lancamento_Nao_Identificado", value)
        End Set
    End Property

    Public Property Permite_Recebimento_Parcial As Boolean
        Get
            Return CBool(Valor("Permite_Recebimento_Parcial", True))
        End Get
        Set(value As Boolean)
            Definir("Permite_Recebimento_Parcial", value)
        End Set
    End Property

    Public Property Permite_Alterar_Caixa As Boolean
        Get
            Return CBool(Valor("Permite_Alterar_Caixa", True))
        End Get
        Set(value As Boolean)
            Definir("Permite_Alterar_Caixa", value)
        End Set
    End Property

    Public Property Permite_Alterar_Desconto As Boolean
        Get
            Return CBool(Valor("Permite_Alterar_Desconto", True))
        End Get
        Set(value As Boolean)
            Definir("Permite_Alterar_Desconto", value)
        End Set
    End Property

    Public Property Cheques_Permite_Alterar_Intervalo As Boolean
        Get
            Return CBool(Valor("Cheques_Permite_Alterar_Intervalo", True))
        End Get
        Set(value As Boolean)
            Definir("Cheques_Permite_Alterar_Intervalo", value)
        End Set
    End Property

    Public Property Permite_Pagamento_Maior_Que_Total As Boolean
        Get
            Return CBool(Valor("Permite_Pagamento_Maior_Que_Total", False))
        End Get
        Set(value As Boolean)
            Definir("Permite_Pagamento_Maior_Que_Total", value)
        End Set
    End Property

    Public Property Permite_Recebimento_Maior_Que_Total As Boolean
        Get
            Return CBool(Valor("Permite_Recebimento_Maior_Que_Total", False))
        End Get
        Set(value As Boolean)
            Definir("Permite_Recebimento_Maior_Que_Total", value)
        End Set
    End Property

    Public Property Pergunta_Se_Troco_Transforma_Em_Credito As Boolean
        Get
            Return CBool(Valor("Pergunta_Se_Troco_Transforma_Em_Credito", False))
        End Get
        Set(value As Boolean)
            Definir("Pergunta_Se_Troco_Transforma_Em_Credito", value)
        End Set
    End Property

    Public Property Nao_Permite_Troco_Forma_Pagamento_Diferente_Dinheiro As Boolean
        Get
            Return CBool(Valor("Nao_Permite_Troco_Forma_Pagamento_Diferente_Dinheiro", False))
        End Get
        Set(value As Boolean)
            Definir("Nao_Permite_Troco_Forma_Pagamento_Diferente_Dinheiro", value)
        End Set
    End Property

    Public Property Calcular_Desconto_Juros_Multa_Automaticamente As Boolean
        Get
            Return CBool(Valor("Calcular_Desconto_Juros_Multa_Automaticamente", False))
        End Get
        Set(value As Boolean)
            Definir("Calcular_Desconto_Juros_Multa_Automaticamente", value)
        End Set
    End Property

    Public Property Limite_Percentual_Juros As Decimal
        Get
            Return CDec(Valor("Limite_Percentual_Juros", 100D))
        End Get
        Set(value As Decimal)
            Definir("Limite_Percentual_Juros", value)
        End Set
    End Property

    Public Property Limite_Percentual_Multa As Decimal
        Get
            Return CDec(Valor("Limite_Percentual_Multa", 100D))
        End Get
        Set(value As Decimal)
            Definir("Limite_Percentual_Multa", value)
        End Set
    End Property

    Public Property Limite_Percentual_Desconto As Decimal
        Get
            Return CDec(Valor("Limite_Percentual_Desconto", 100D))
        End Get
        Set(value As Decimal)
            Definir("Limite_Percentual_Desconto", value)
        End Set
    End Property

    Public Property Cheques_Quantidade_Maxima As Integer
        Get
            Return CInt(Valor("Cheques_Quantidade_Maxima", 12))
        End Get
        Set(value As Integer)
            Definir("Cheques_Quantidade_Maxima", value)
        End Set
    End Property

    Public Property Cheques_Prazo As Integer
        Get
            Return CInt(Valor("Cheques_Prazo", 30))
        End Get
        Set(value As Integer)
            Definir("Cheques_Prazo", value)
        End Set
    End Property

    Public Property Cheques_Maxima_Dias As Integer
        Get
            Return CInt(Valor("Cheques_Maxima_Dias", 0))
        End Get
        Set(value As Integer)
            Definir("Cheques_Maxima_Dias", value)
        End Set
    End Property

    ''' <summary>How the values of the accounts are classified (code of Formas_Classificar_Valores_Financeiro_Contas).</summary>
    Public Property Conta_Forma_Classificar_Valores As String
        Get
            Return CStr(Valor("Conta_Forma_Classificar_Valores", ""))
        End Get
        Set(value As String)
            Definir("Conta_Forma_Classificar_Valores", value)
        End Set
    End Property

    ''' <summary>How many months of the open accounts ahead the account reports print as the forecast (0: none).</summary>
    Public Property Conta_Meses_Imprimir_Previsao As Integer
        Get
            Return CInt(Valor("Conta_Meses_Imprimir_Previsao", 0))
        End Get
        Set(value As Integer)
            Definir("Conta_Meses_Imprimir_Previsao", value)
        End Set
    End Property

    Public Property Cheques_Tipo_Intervalo As Unidade_Medida_Intervalo
        Get
            Return CType(CInt(Valor("Cheques_Tipo_Intervalo", CInt(Unidade_Medida_Intervalo.Dias))), Unidade_Medida_Intervalo)
        End Get
        Set(value As Unidade_Medida_Intervalo)
            Definir("Cheques_Tipo_Intervalo", CInt(value))
        End Set
    End Property

    Public Property Parcelamento_Maxima_Parcelas As Integer
        Get
            Return CInt(Valor("Parcelamento_Maxima_Parcelas", 12))
        End Get
        Set(value As Integer)
            Definir("Parcelamento_Maxima_Parcelas", value)
        End Set
    End Property

    Public Property Parcelamento_Maxima_Dias As Integer
        Get
            Return CInt(Valor("Parcelamento_Maxima_Dias", 0))
        End Get
        Set(value As Integer)
            Definir("Parcelamento_Maxima_Dias", value)
        End Set
    End Property

    Public Property Parcelamento_Prazo As Integer
        Get
            Return CInt(Valor("Parcelamento_Prazo", 30))
        End Get
        Set(value As Integer)
            Definir("Parcelamento_Prazo", value)
        End Set
    End Property

    Public Property Parcelamento_Tipo_Intervalo As Unidade_Medida_Intervalo
        Get
            Return CType(CInt(Valor("Parcelamento_Tipo_Intervalo", CInt(Unidade_Medida_Intervalo.Dias))), Unidade_Medida_Intervalo)
        End Get
        Set(value As Unidade_Medida_Intervalo)
            Definir("Parcelamento_Tipo_Intervalo", CInt(value))
        End Set
    End Property

    Public Property Parcelamento_Tipo_Parcelamento As Tipos_Conta
        Get
            Return CType(CInt(Valor("Parcelamento_Tipo_Parcelamento", CInt(Tipos_Conta.Carteira))), Tipos_Conta)
        End Get
        Set(value As Tipos_Conta)
            Definir("Parcelamento_Tipo_Parcelamento", CInt(value))
        End Set
    End Property

    Public Property Parcelamento_Permite_Alterar_Tipo_Parcelamento As Boolean
        Get
            Return CBool(Valor("Parcelamento_Permite_Alterar_Tipo_Parcelamento", True))
        End Get
        Set(value As Boolean)
            Definir("Parcelamento_Permite_Alterar_Tipo_Parcelamento", value)
        End Set
    End Property

    Public Property Parcelamento_Permite_Alterar_Intervalo As Boolean
        Get
            Return CBool(Valor("Parcelamento_Permite_Alterar_Intervalo", True))
        End Get
        Set(value As Boolean)
            Definir("Parcelamento_Permite_Alterar_Intervalo", value)
        End Set
    End Property

    Public Property Cartoes_Maxima_Parcelas As Integer
        Get
            Return CInt(Valor("Cartoes_Maxima_Parcelas", 12))
        End Get
        Set(value As Integer)
            Definir("Cartoes_Maxima_Parcelas", value)
        End Set
    End Property

    Public Property Exibe_Pontos_Fidelidade As Boolean
        Get
            Return CBool(Valor("Exibe_Pontos_Fidelidade", False))
        End Get
        Set(value As Boolean)
            Definir("Exibe_Pontos_Fidelidade", value)
        End Set
    End Property

    Public Property Permite_Rec_Prazo_Cliente_Atraso As Boolean
        Get
            Return CBool(Valor("Permite_Rec_Prazo_Cliente_Atraso", True))
        End Get
        Set(value As Boolean)
            Definir("Permite_Rec_Prazo_Cliente_Atraso", value)
        End Set
    End Property

#End Region

#Region "Manutenção"
    ''' <summary>The level 3 account the maintenance posts by default (Detalhe_Plano_Contas3_RecDesp).</summary>
    Public ReadOnly Property ORDEM_PLANO_CONTAS3_PADRAO_RECDESP As Integer
        Get
            Return CInt(Val(If(Detalhe_Plano_Contas3_RecDesp.Valor_Salvar, 0)))
        End Get
    End Property

    ''' <summary>The level 3 account of cheques (Detalhe_Plano_Contas3_Recebimento_Cheque).</summary>
    Public ReadOnly Property ORDEM_PLANO_CONTAS3_PADRAO_CHEQUE As Integer
        Get
            Return CInt(Val(If(Detalhe_Plano_Contas3_Recebimento_Cheque.Valor_Salvar, 0)))
        End Get
    End Property

    ''' <summary>The level 3 account of installments (Detalhe_Plano_Contas3_Recebimento_Parcelamento).</summary>
    Public ReadOnly Property ORDEM_PLANO_CONTAS3_PADRAO_PARCELAMENTO As Integer
        Get
            Return CInt(Val(If(Detalhe_Plano_Contas3_Recebimento_Parcelamento.Valor_Salvar, 0)))
        End Get
    End Property

    ''' <summary>The level 3 account of debits (Detalhe_Plano_Contas3_Debito).</summary>
    Public ReadOnly Property ORDEM_PLANO_CONTAS3_PADRAO_DEBITO As Integer
        Get
            Return CInt(Val(If(Detalhe_Plano_Contas3_Debito.Valor_Salvar, 0)))
        End Get
    End Property

    ''' <summary>How many boleto and booklet slips may be made (0: no limit).</summary>
    Public Property Quantidade_Impressoes_Boleto_Carne_Permitidas As Integer
        Get
            Return CInt(Valor("Quantidade_Impressoes_Boleto_Carne_Permitidas", 0))
        End Get
        Set(value As Integer)
            Definir("Quantidade_Impressoes_Boleto_Carne_Permitidas", value)
        End Set
    End Property

    ''' <summary>The fee charged per cheque put in custody.</summary>
    Public Property TAXA_FOLHA_CHEQUE_CUSTODIA As Decimal
        Get
            Return CDec(Valor("TAXA_FOLHA_CHEQUE_CUSTODIA", 0D))
        End Get
        Set(value As Decimal)
            Definir("TAXA_FOLHA_CHEQUE_CUSTODIA", value)
        End Set
    End Property

    ''' <summary>The largest custody rate (per cent) allowed.</summary>
    Public Property MAXIMO_TAXA_CUSTODIA As Decimal
        Get
            Return CDec(Valor("MAXIMO_TAXA_CUSTODIA", 0D))
        End Get
        Set(value As Decimal)
            Definir("MAXIMO_TAXA_CUSTODIA", value)
        End Set
    End Property

    ''' <summary>The largest discount rate (per cent) of a cheque.</summary>
    Public Property PORCENTAGEM_MAXIMA_DESCONTO_CHEQUE As Decimal
        Get
            Return CDec(Valor("PORCENTAGEM_MAXIMA_DESCONTO_CHEQUE", 0D))
        End Get
        Set(value As Decimal)
            Definir("PORCENTAGEM_MAXIMA_DESCONTO_CHEQUE", value)
        End Set
    End Property

    ''' <summary>The cheques a return is paid with may have their interval changed.</summary>
    Public Property CHEQUES_PERMITE_ALTERAR_INTERVALO_PADRAO As Boolean
        Get
            Return CBool(Valor("CHEQUES_PERMITE_ALTERAR_INTERVALO_PADRAO", True))
        End Get
        Set(value As Boolean)
            Definir("CHEQUES_PERMITE_ALTERAR_INTERVALO_PADRAO", value)
        End Set
    End Property

    ''' <summary>The most cheques a return is paid with.</summary>
    Public Property CHEQUES_QUANTIDADE_MAXIMA_CHEQUES As Integer
        Get
            Return CInt(Valor("CHEQUES_QUANTIDADE_MAXIMA_CHEQUES", 12))
        End Get
        Set(value As Integer)
            Definir("CHEQUES_QUANTIDADE_MAXIMA_CHEQUES", value)
        End Set
    End Property

    ''' <summary>The most days ahead those cheques may be dated (0: no limit).</summary>
    Public Property CHEQUES_QUANTIDADE_MAXIMA_DIAS As Integer
        Get
            Return CInt(Valor("CHEQUES_QUANTIDADE_MAXIMA_DIAS", 0))
        End Get
        Set(value As Integer)
            Definir("CHEQUES_QUANTIDADE_MAXIMA_DIAS", value)
        End Set
    End Property

    ''' <summary>The code of the unit of the interval between those cheques.</summary>
    Public Property CHEQUES_TIPO_INTERVALO_PADRAO As String
        Get
            Return CStr(Valor("CHEQUES_TIPO_INTERVALO_PADRAO", CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Unidade_Medida_Intervalo.Dias))))
        End Get
        Set(value As String)
            Definir("CHEQUES_TIPO_INTERVALO_PADRAO", value)
        End Set
    End Property

    ''' <summary>The interval between those cheques.</summary>
    Public Property CHEQUES_PRAZO_PADRAO As Integer
        Get
            Return CInt(Valor("CHEQUES_PRAZO_PADRAO", 30))
        End Get
        Set(value As Integer)
            Definir("CHEQUES_PRAZO_PADRAO", value)
        End Set
    End Property

    ''' <summary>The account book maintenance includes the balance still to fall due.</summary>
    Public Property INCLUIR_SALDO_FUTURO As Boolean
        Get
            Return CBool(Valor("INCLUIR_SALDO_FUTURO", False))
        End Get
        Set(value As Boolean)
            Definir("INCLUIR_SALDO_FUTURO", value)
        End Set
    End Property

    ''' <summary>The account book maintenance may show and change the balance of the accounts.</summary>
    Public Property PERMITE_ALTERAR_INFORMACOES As Boolean
        Get
            Return CBool(Valor("PERMITE_ALTERAR_INFORMACOES", True))
        End Get
        Set(value As Boolean)
            Definir("PERMITE_ALTERAR_INFORMACOES", value)
        End Set
    End Property

    ''' <summary>The account book maintenance shows the column of the product's complement.</summary>
    Public Property EXIBE_COLUNA_COMPLEMENTO_PRODUTO As Boolean
        Get
            Return CBool(Valor("EXIBE_COLUNA_COMPLEMENTO_PRODUTO", False))
        End Get
        Set(value As Boolean)
            Definir("EXIBE_COLUNA_COMPLEMENTO_PRODUTO", value)
        End Set
    End Property

#End Region

#Region "Gravação"
    Private Function Dados() As Classe_Configuracoes_Filtros
        Dim Filial As Integer = If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem))
        Return New Classe_Configuracoes_Filtros(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Filial, 0, _Nome_Tela, "", True)
    End Function

    Private Shared Function Tipo_Da_Propriedade(Nome As String) As Type
        Dim P = GetType(Classe_Financeiro_Contas_Configuracoes_v2).GetProperty(Nome)
        Return If(P Is Nothing, GetType(String), P.PropertyType)
    End Function

    ''' <summary>Reads the stored settings of the screen (once; the screen's later changes are kept).</summary>
    Public Sub Carregar_Configuracoes_Anteriores()
        If _Carregado Then Exit Sub
        Dim Lidos = Dados()
        For Each Linha_Lida In Lidos.Lista.Cast(Of Configuracoes_Filtros)()
            If Linha_Lida.Valor Is Nothing Then Continue For
            Dim D As Detalhes_Sub_Tabela = Nothing
            If Detalhes().TryGetValue(Linha_Lida.Campo, D) Then
                D.Valor_Salvar = CInt(Val(Linha_Lida.Valor))
            Else
                Dim Tipo = Tipo_Da_Propriedade(Linha_Lida.Campo)
                If Tipo.IsEnum Then Tipo = GetType(Integer)
                _Valores(Linha_Lida.Campo) = Convert.ChangeType(Linha_Lida.Valor, Tipo, CultureInfo.InvariantCulture)
            End If
        Next
        _Carregado = True
        Guardar_Gravados()
        Envia_Propriedade_Alterada("")
    End Sub

    ''' <summary>Writes every setting changed or read, and the accounts chosen (Recarregar: read them again afterwards).</summary>
    Public Sub Salvar_Configuracoes(Optional Recarregar As Boolean = False)
        Dim Gravar = Dados()
        For Each Par In _Valores
            Gravar.Valor_Campo(Par.Key) = Par.Value
        Next
        For Each D In Detalhes()
            Gravar.Valor_Campo(D.Key) = If(D.Value.Valor_Salvar Is Nothing, Nothing, CStr(D.Value.Valor_Salvar))
        Next
        Gravar.Gravar_Lista_Sync()
        Guardar_Gravados()
        If Recarregar Then
            _Carregado = False
            _Valores.Clear()
            Carregar_Configuracoes_Anteriores()
        End If
    End Sub

    ''' <summary>Drops the changes made since the settings were last read or written.</summary>
    Public Sub Cancela_Alteracoes()
        _Valores.Clear()
        Dim Campos_Detalhes = Detalhes()
        For Each Par In _Valores_Gravados
            If Campos_Detalhes.ContainsKey(Par.Key) Then
                Campos_Detalhes(Par.Key).Valor_Salvar = Par.Value
            Else
                _Valores(Par.Key) = Par.Value
            End If
        Next
        Envia_Propriedade_Alterada("")
    End Sub

    Private Sub Guardar_Gravados()
        _Valores_Gravados = New Dictionary(Of String, Object)(_Valores)
        For Each D In Detalhes()
            _Valores_Gravados(D.Key) = D.Value.Valor_Salvar
        Next
    End Sub
#End Region

End Class
