Imports S9_Ambiente.Enumerador.Movimento.Telas
Imports S9_Classe_Dados

''' <summary>
''' The sale of the fiscal (front-of-store) screens, issued in the fiscal printer (ECF): each item added goes on the
''' sale's coupon (opened with the first), the coupon is totalled with the sale's discount, paid with the forms of the
''' sale's settlement and closed when the receipt is confirmed and, when the sale is abandoned, cancelled after the
''' screen agrees (Antes_Cancela_Cupom_Fiscal). The card payment (TEF) asks the screen through the TEF_* events.
''' </summary>
Public Class Classe_Movimento_Saida_Tela_Saida_Fiscal
    Inherits Classe_Movimento_Saida_Tela_Saida

    ''' <summary>Before a coupon is cancelled: the screen confirms (and checks the permission); False stops it.</summary>
    Public Event Antes_Cancela_Cupom_Fiscal(ByRef Continuar As Boolean)
    ''' <summary>The card network asks the operator to confirm a message.</summary>
    Public Event TEF_Confirmar_Acao_Usuario(Mensagem As String)
    ''' <summary>The card receipt failed to print: the screen says whether to try again.</summary>
    Public Event TEF_Tentar_Novamente_Impressao(ByRef Continuar As Boolean)
    ''' <summary>A status line of the card transaction.</summary>
    Public Event TEF_Informar_Status(Mensagem As String)
    ''' <summary>The payment asks for the beneficiary entity (donations on the coupon).</summary>
    Public Event Chama_Tela_Entidade_Beneficiaria()

    Private _Cupom_Totalizado As Boolean
    Private _Cupom_Fechado As Boolean
    Private _Linha_Cupom As Movimento_Documentos_Fiscais

    Public Sub New()
        Me.New(Telas_Movimento.Saida_Fiscal)
    End Sub

    Public Sub New(Tipo_Tela As Telas_Movimento)
        MyBase.New(False, Tipo_Tela)
    End Sub

    ''' <summary>A new sale starts a new coupon: none totalled, closed or numbered yet.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        _Cupom_Totalizado = False
        _Cupom_Fechado = False
        _Linha_Cupom = Nothing
    End Sub

    ''' <summary>The coupon was totalled (no item may change any more).</summary>
    Public ReadOnly Property Cupom_Totalizado As Boolean
        Get
            Return _Cupom_Totalizado
        End Get
    End Property

    ''' <summary>The coupon was closed (paid) in the printer.</summary>
    Public ReadOnly Property Cupom_Fechado As Boolean
        Get
            Return _Cupom_Fechado
        End Get
    End Property

    ''' <summary>With the sale, the row of its closed coupon (number and date) is written.</summary>
    Protected Overrides Sub Gravar_Documentos_Fiscais()
        MyBase.Gravar_Documentos_Fiscais()
        If _Linha_Cupom IsNot Nothing AndAlso Not String.IsNullOrEmpty(_Linha_Cupom.Numero) Then Controlador_Documentos_Fiscais.Gravar_Documento(_Linha_Cupom, Linha.Ordem)
    End Sub

    ''' <summary>The fiscal document row of the sale's coupon.</summary>
    Public ReadOnly Property Linha_Cupom As Movimento_Documentos_Fiscais
        Get
            If _Linha_Cupom Is Nothing Then _Linha_Cupom = New Movimento_Documentos_Fiscais With {.Modelo = "2D", .Ordem_Movimento = If(Linha Is Nothing, 0, Linha.Ordem)}
            Return _Linha_Cupom
        End Get
    End Property

    ''' <summary>
    ''' Whether the sale goes on a fiscal coupon: a sale (Venda) of the coupon screens (Saida_Fiscal, Saida_ECF) of an
    ''' installation with a fiscal printer.
    ''' </summary>
    Public ReadOnly Property Emite_Cupom_Fiscal As Boolean
        Get
            Return (Tipo_Tela = Telas_Movimento.Saida_Fiscal OrElse Tipo_Tela = Telas_Movimento.Saida_ECF) AndAlso Linha IsNot Nothing AndAlso
                   Linha.Tipo_Operacao = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.Venda)) AndAlso Impressora_Fiscal.Configurado
        End Get
    End Property

    ''' <summary>On a coupon sale the item is checked, given its CFOP and taxes and registered on the coupon with them before it joins the sale, so an item the printer refuses is not kept.</summary>
    Public Overrides Sub Adiciona_Prod_Serv(Validar As Boolean)
        Dim Cupom = Emite_Cupom_Fiscal
        If Cupom Then
            If Validar Then Controlador_Itens.Validar_Item(Controlador_Itens.Linha, True)
            Configura_CFOP_Item(Controlador_Itens.Linha)
            Registra_Item_Cupom_Fiscal(Controlador_Itens.Linha)
        End If
        MyBase.Adiciona_Prod_Serv(Validar AndAlso Not Cupom)
    End Sub

    ''' <summary>
    ''' Registers the item on the sale's coupon in the printer, opening the coupon first (naming the sale's consumer)
    ''' when none is open; a totalled coupon takes no more items. The printer's errors are thrown.
    ''' </summary>
    Public Sub Registra_Item_Cupom_Fiscal(Item As Movimento_Item)
        If _Cupom_Totalizado Then Throw New InvalidOperationException("O cupom já foi totalizado. Não é possível lançar novos itens.")
        Dim Impressora = Impressora_Fiscal.Instancia
        If Not Impressora.Cupom_Aberto Then
            Impressora.Abre_Cupom(If(Linha.NFCE_Cupom_Documento_Cliente, ""), If(Linha.NFCE_Cupom_Nome_Cliente, ""), If(Linha.NFCE_Cupom_Endereco_Cliente, ""))
            _Cupom_Fechado = False
        End If
        Impressora.Vende_Item(Item.Codigo, Item.Linha_Banco_Dados.Nome, Item.Linha_Banco_Dados.ICMS_CST_CSOSN, Item.Linha_Banco_Dados.ICMS_Normal_Percentual,
                              Item.Quantidade, Item.Preco_Unitario, Item.Desconto_Valor)
    End Sub

    ''' <summary>The forms of payment of the sale's settlement that were used, with their amounts, as the coupon is paid.</summary>
    Public Function Formas_Pagamento_Cupom() As List(Of KeyValuePair(Of String, Decimal))
        Dim Formas = Controlador_Formas_Recebimento_Pagamento
        Return {New KeyValuePair(Of String, Decimal)("Dinheiro", Formas.Linha.Dinheiro_Valor),
                New KeyValuePair(Of String, Decimal)("Cheque", Formas.Controlador_Cheques.Total),
                New KeyValuePair(Of String, Decimal)("Cartão", Formas.Controlador_Cartoes.Total),
                New KeyValuePair(Of String, Decimal)("Crediário", Formas.Controlador_Parcelamento.Total),
                New KeyValuePair(Of String, Decimal)("Conta Cliente", Formas.Linha.Conta_Caderno_Valor),
                New KeyValuePair(Of String, Decimal)("Crédito", Formas.Linha.Credito_Valor),
                New KeyValuePair(Of String, Decimal)("Vale", Formas.Linha.Vale_Valor),
                New KeyValuePair(Of String, Decimal)("Depósito", Formas.Linha.Conta_Bancaria_Valor)}.Where(Function(F) F.Value > 0).ToList()
    End Function

    ''' <summary>
    ''' Pays and closes the sale's coupon: totals it with the sale's discount when not yet, registers each form of
    ''' payment of the sale's settlement (Formas_Pagamento_Cupom) and closes it with Mensagem at its foot. Cupom_Fechado
    ''' is the printer's answer; the closed coupon's number (COO) and date go to Linha_Cupom. The printer's errors are
    ''' thrown.
    ''' </summary>
    Public Function Fecha_Cupom_Fiscal(Mensagem As String) As Boolean
        If Not _Cupom_Totalizado Then Totaliza_Cupom_Fiscal(Linha.Desconto_Valor_Somado)
        Dim Impressora = Impressora_Fiscal.Instancia
        For Each Forma In Formas_Pagamento_Cupom()
            Impressora.Efetua_Forma_Pagamento(Forma.Key, Forma.Value)
        Next
        _Cupom_Fechado = Impressora.Fecha_Cupom(Mensagem)
        If _Cupom_Fechado Then
            Linha_Cupom.Numero = CStr(Impressora.COO)
            Linha_Cupom.Data_Emissao = Impressora.Data_Hora
        End If
        Envia_Propriedade_Alterada("Cupom_Fechado")
        Return _Cupom_Fechado
    End Function

    ''' <summary>The text at the foot of the sale's coupon: the screen's footer message, and the sale's seller when the settings ask for it.</summary>
    Public Function Mensagem_Cupom_Fiscal() As String
        Dim Linhas As New List(Of String)
        If Configuracoes_Movimento.FISCAL_IMPRIMIR_VENDEDOR AndAlso If(Controlador_Vendedor_1.Linha?.Ordem, 0) <> 0 Then Linhas.Add("Vendedor: " & Controlador_Vendedor_1.Linha.Nome)
        If Not String.IsNullOrWhiteSpace(Configuracoes_Movimento.FISCAL_MENSAGEM_RODAPE) Then Linhas.Add(Configuracoes_Movimento.FISCAL_MENSAGEM_RODAPE)
        Return String.Join(vbCrLf, Linhas)
    End Function

    ''' <summary>Totals the coupon of the sale in the printer with the sale's discount (an amount, not negative).</summary>
    Public Sub Totaliza_Cupom_Fiscal(Desconto As Decimal)
        If Not Controlador_Itens.Lista_Tem_Registros Then Throw New S9_Excecao.Excecoes.Validacao.Lista_Esta_Vazia("Itens")
        If Desconto < 0 Then Throw New ArgumentOutOfRangeException(NameOf(Desconto), "O desconto do cupom não pode ser negativo.")
        Impressora_Fiscal.Instancia.Totaliza_Cupom(Desconto)
        _Cupom_Totalizado = True
        Envia_Propriedade_Alterada("Cupom_Totalizado")
    End Sub

    ''' <summary>
    ''' Cancels the sale's coupon (the open one, or the one closed for this sale): True when cancelled, or when there is
    ''' none to cancel; False when the screen refused (Antes_Cancela_Cupom_Fiscal). The printer's errors are thrown.
    ''' </summary>
    Public Function Cancela_Cupom_Fiscal() As Boolean
        If Not Impressora_Fiscal.Instancia.Cupom_Aberto AndAlso Not _Cupom_Fechado Then Return True
        Dim Continuar As Boolean = True
        RaiseEvent Antes_Cancela_Cupom_Fiscal(Continuar)
        If Not Continuar Then Return False
        Impressora_Fiscal.Instancia.Cancela_Cupom()
        Linha_Cupom.Documento_Cancelado = True
        If Linha_Cupom.Ordem <> 0 Then Controlador_Documentos_Fiscais.Gravar_Documento(Linha_Cupom, Linha_Cupom.Ordem_Movimento)
        _Cupom_Totalizado = False
        _Cupom_Fechado = False
        Envia_Propriedade_Alterada("Cupom_Totalizado")
        Envia_Propriedade_Alterada("Cupom_Fechado")
        Return True
    End Function

End Class
