Imports System.Runtime.CompilerServices
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The settings of a movement screen (sale screens, and through Classe_Configuracoes_Tela_Entrada
''' the purchase screen), kept per branch under the screen's name: each setting is a field of
''' Classe_Configuracoes_Filtros named as the property; a setting never stored reads as its default
''' (zero, empty or off). Gravar_Lista_Sync writes the changed settings.
''' </summary>
Public Class Classe_Configuracoes_Tela_Saida
    Inherits Classe_Configuracoes_Filtros
    Implements IConfiguracoes_Movimento

    Private _Detalhe_Plano_Conta_Troca_Simplificada As Detalhes_Sub_Tabela(Of Plano_Contas3)

    Public Sub New(Tipo_Tela As Enumerador.Movimento.Telas.Telas_Movimento)
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID, Filial_Atual_Ordem(), 0, Tipo_Tela.ToString.ToUpper, "", True)
        Me.Tipo_Tela = Tipo_Tela
    End Sub

    ''' <summary>The screen the settings belong to.</summary>
    Public ReadOnly Property Tipo_Tela As Enumerador.Movimento.Telas.Telas_Movimento

    ''' <summary>Whether the screen shows its fiscal options (printer and fiscal documents).</summary>
    Public Property VISIVEL_FISCAL As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    ''' <summary>The text printed on the promissory notes of the sale's installments.</summary>
    Public Property IMPRIMIR_NOTA_PROMISSORIA_TEXTO As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar_Campo(value)
        End Set
    End Property


    ''' <summary>The movement's additional text may be typed freely (TEXTO_ADICIONAL_LIVRE_EDICAO).</summary>
    Public Property TEXTO_ADICIONAL_LIVRE_EDICAO As Boolean Implements IConfiguracoes_Movimento.Texto_Adicional_Livre_Edicao
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    ''' <summary>Lines may only be added to the movement's additional text (TEXTO_ADICIONAL_SOMENTE_ADICIONAR).</summary>
    Public Property TEXTO_ADICIONAL_SOMENTE_ADICIONAR As Boolean Implements IConfiguracoes_Movimento.Texto_Adicional_Somente_Adicionar
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    ''' <summary>The movement's additional text may not be changed (TEXTO_ADICIONAL_NAO_PERMITIR).</summary>
    Public Property TEXTO_ADICIONAL_NAO_PERMITIR As Boolean Implements IConfiguracoes_Movimento.Texto_Adicional_Nao_Permitir
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Private Shared Function Filial_Atual_Ordem() As Integer
        If Ambiente.Filial_Atual.Instancia Is Nothing Then Return 0
        Return CInt(Ambiente.Filial_Atual.Instancia.Ordem)
    End Function

    Protected Function Ler(Of T)(Padrao As T, <CallerMemberName> Optional Campo As String = Nothing) As T
        Return Valor_Campo_Tipado(Campo, Padrao)
    End Function

    Protected Sub Gravar_Campo(Valor As Object, <CallerMemberName> Optional Campo As String = Nothing)
        Valor_Campo(Campo) = Valor
    End Sub

    ''' <summary>Writes the changed settings.</summary>
    Public Sub Gravar()
        Gravar_Lista_Sync()
    End Sub

    ''' <summary>The kinds of operation (Operacoes.Tipo) the screen may use; empty allows all.</summary>
    Public ReadOnly Property Lista_Operacoes_Permitidas As List(Of String)
        Get
            Return Ler("", "OPERACOES_PERMITIDAS").Split(","c).Select(Function(T) T.Trim).Where(Function(T) T <> "").ToList
        End Get
    End Property

    ''' <summary>
    ''' The ticket print layouts (of the kind the sale screens' ticket search lists), by name: those the screen's
    ''' automatic ticket may be fixed to (ORDEM_LAYOUT_FIXO_GRAVAR, ORDEM_LAYOUT_FIXO_RECEBER, FISCAL_ORDEM_TICKET hold
    ''' the Ordem of one).
    ''' </summary>
    Public ReadOnly Property Lista_Layout_Configuravel_Ticket As List(Of Layout_Impressao)
        Get
            Dim Tipo_Ticket = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Layout_Configuravel.Enum_Tipos_Layout.Recibo_PIMACO))
            Return Contexto_Lista.Set(Of Layout_Impressao)().Where(Function(L) L.Tipo_Layout = Tipo_Ticket).OrderBy(Function(L) L.Nome).ToList
        End Get
    End Property

    ''' <summary>The account of the plan the simple exchange's credit goes to (PLANO_CONTAS_TROCA_SIMPLIFICADA).</summary>
    Public ReadOnly Property Detalhe_Plano_Conta_Troca_Simplificada As Detalhes_Sub_Tabela(Of Plano_Contas3)
        Get
            If _Detalhe_Plano_Conta_Troca_Simplificada Is Nothing Then
                _Detalhe_Plano_Conta_Troca_Simplificada = New Detalhes_Sub_Tabela(Of Plano_Contas3)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
                If PLANO_CONTAS_TROCA_SIMPLIFICADA <> 0 Then _Detalhe_Plano_Conta_Troca_Simplificada.Valor_Salvar = PLANO_CONTAS_TROCA_SIMPLIFICADA
                AddHandler _Detalhe_Plano_Conta_Troca_Simplificada.Valor_SalvarChanged,
                    Sub() PLANO_CONTAS_TROCA_SIMPLIFICADA = CInt(If(_Detalhe_Plano_Conta_Troca_Simplificada.Valor_Salvar, 0))
            End If
            Return _Detalhe_Plano_Conta_Troca_Simplificada
        End Get
    End Property

    Private ReadOnly _Detalhes As New Dictionary(Of String, Detalhes_Sub_Tabela)

    ''' <summary>
    ''' The code field of a row of another table kept in the setting Campo (the row's key): made once,
    ''' showing the stored row, and writing the chosen row's key back to the setting.
    ''' </summary>
    Protected Function Detalhe_Campo(Of T As Class)(Campo As String) As Detalhes_Sub_Tabela(Of T)
        If Not _Detalhes.ContainsKey(Campo) Then
            Dim Detalhe = New Detalhes_Sub_Tabela(Of T)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
            Dim Valor = Ler(0, Campo)
            If Valor <> 0 Then Detalhe.Valor_Salvar = Valor
            AddHandler Detalhe.Valor_SalvarChanged, Sub() Gravar_Campo(CInt(If(Detalhe.Valor_Salvar, 0)), Campo)
            _Detalhes(Campo) = Detalhe
        End If
        Return DirectCast(_Detalhes(Campo), Detalhes_Sub_Tabela(Of T))
    End Function

    ''' <summary>The cash register the screen starts with (ORDEM_CAIXA_PADRAO).</summary>
    Public ReadOnly Property Detalhe_Caixa As Detalhes_Sub_Tabela(Of Caixas)
        Get
            Return Detalhe_Campo(Of Caixas)("ORDEM_CAIXA_PADRAO")
        End Get
    End Property

    ''' <summary>The customer/supplier the screen starts with (ORDEM_CLI_FOR_PADRAO).</summary>
    Public ReadOnly Property Detalhe_Cli_For As Detalhes_Sub_Tabela(Of Cli_For)
        Get
            Return Detalhe_Campo(Of Cli_For)("ORDEM_CLI_FOR_PADRAO")
        End Get
    End Property

    ''' <summary>The operation the screen starts with (ORDEM_OPERACAO_PADRAO).</summary>
    Public ReadOnly Property Detalhe_Operacao As Detalhes_Sub_Tabela(Of Operacoes)
        Get
            Return Detalhe_Campo(Of Operacoes)("ORDEM_OPERACAO_PADRAO")
        End Get
    End Property

    ''' <summary>The first salesperson the screen starts with (ORDEM_VENDEDOR1_PADRAO).</summary>
    Public ReadOnly Property Detalhe_Vendedor1 As Detalhes_Sub_Tabela(Of Funcionarios)
        Get
            Return Detalhe_Campo(Of Funcionarios)("ORDEM_VENDEDOR1_PADRAO")
        End Get
    End Property

    ''' <summary>The second salesperson the screen starts with (ORDEM_VENDEDOR2_PADRAO).</summary>
    Public ReadOnly Property Detalhe_Vendedor2 As Detalhes_Sub_Tabela(Of Funcionarios)
        Get
            Return Detalhe_Campo(Of Funcionarios)("ORDEM_VENDEDOR2_PADRAO")
        End Get
    End Property

    ''' <summary>The bank account the payments go to by default (ORDEM_CONTAS_BANCARIAS_PADRAO).</summary>
    Public ReadOnly Property Detalhe_Contas_Bancarias As Detalhes_Sub_Tabela(Of Contas_Bancarias)
        Get
            Return Detalhe_Campo(Of Contas_Bancarias)("ORDEM_CONTAS_BANCARIAS_PADRAO")
        End Get
    End Property

    ''' <summary>The entry operation the simple exchange's returned items come in with (OPERACAO_ENTRADA_TROCA_SIMPLIFICADA).</summary>
    Public ReadOnly Property Detalhe_Operacao_Entrada_Troca_Simplificada As Detalhes_Sub_Tabela(Of Operacoes)
        Get
            Return Detalhe_Campo(Of Operacoes)("OPERACAO_ENTRADA_TROCA_SIMPLIFICADA")
        End Get
    End Property

    ''' <summary>The account of the plan the change given back is posted to (PLANO_CONTAS_TROCO).</summary>
    Public ReadOnly Property Detalhe_Plano_Conta_Troco As Detalhes_Sub_Tabela(Of Plano_Contas3)
        Get
            Return Detalhe_Campo(Of Plano_Contas3)("PLANO_CONTAS_TROCO")
        End Get
    End Property

    ''' <summary>The account of the plan the movement's accounts go to by default (PLANO_DE_CONTAS_PADRAO).</summary>
    Public ReadOnly Property Detalhe_Plano_Contas3 As Detalhes_Sub_Tabela(Of Plano_Contas3)
        Get
            Return Detalhe_Campo(Of Plano_Contas3)("PLANO_DE_CONTAS_PADRAO")
        End Get
    End Property

    ''' <summary>The account of the plan the freight's accounts go to by default (PLANO_DE_CONTAS_FRETE_PADRAO).</summary>
    Public ReadOnly Property Detalhe_Plano_Contas3_Frete As Detalhes_Sub_Tabela(Of Plano_Contas3)
        Get
            Return Detalhe_Campo(Of Plano_Contas3)("PLANO_DE_CONTAS_FRETE_PADRAO")
        End Get
    End Property

    ''' <summary>The text a promissory note carries when none was written (the B_Padrao button puts it back).</summary>
    Public ReadOnly Property TEXTO_PADRAO_PROMISSORIA As String
        Get
            Return "NOTA PROMISSÓRIA" & ControlChars.Cr &
                   "Pagarei por esta única via de NOTA PROMISSÓRIA a quantia e no vencimento acima," & ControlChars.Cr &
                   "em moeda corrente deste país, ao credor ou à sua ordem." & ControlChars.Cr &
                   ControlChars.Cr &
                   "Emitente: ____________________________________________" & ControlChars.Cr &
                   "Assinatura: __________________________________________"
        End Get
    End Property

    Public Property ABRIR_GAVETA_AUTOMATICAMENTE As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property ALTERAR_CAIXA_PADRAO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property ALTERAR_CLI_FOR_PADRAO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property ALTERAR_INDICADOR_PRESENCIAL_PADRAO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property ALTERAR_MODELO_NOTA_PADRAO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property ALTERAR_OPERACAO_PADRAO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property ALTERAR_TABELA_PADRAO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property ALTERAR_VENDEDOR1_PADRAO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property ALTERAR_VENDEDOR2_PADRAO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property ALTERA_PRECO_UNITARIO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property ALTERA_PRECO_UNITARIO_SERVICOS As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property ALTERA_TABELA_COM_PRODUTO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property BLOQUEIA_SETA_BAIXO_SERIE As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property BUSCAR_CLIENTE_FILIAL_ATUAL As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property CANCELAR_NFE_DESEFETIVAR_SAIDA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property CASAS_DECIMAIS As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property CHAMAR_TELA_ENTRADA_LIMPAR As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property CHEQUES_PERMITE_ALTERAR_INTERVALO_PADRAO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property CHEQUES_PRAZO_MAXIMO_DIAS As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property CHEQUES_PRAZO_PADRAO As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property CHEQUES_QTDE_MAXIMA_CHEQUES As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property CHEQUES_TIPO_INTERVALO As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property CONFIRMAR_ENDERECO_ENTREGA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property CONSIDERAR_LIMITE_DESCONTO As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar_Campo(value)
        End Set
    End Property

    ''' <summary>How a discount on the whole sale treats items sold at a promotional price (Desconto_Precos_Promocionais).</summary>
    Public Property DESCONTO_PRECOS_PROMOCIONAIS As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property CTRL_A_AUMENTA_PRECO_UN As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property DESPACHO_ARGOX_MARGEM_ESQUERDA As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property DESPACHO_ARGOX_MARGEM_SUPERIOR As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property DIGITAR_CLIENTE_EXIBIR_CONTAS_ATRASO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property ENVIAR_NFE_COM_CUPOM_IMPRESSO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property ETIQUETA_BALANCA_QTDE As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property EXIGE_OPERACAO_PADRAO_CLIENTE As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property EXIGE_SENHA_PARA_EDITAR_ITENS As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property EXIGE_SENHA_PARA_EXCLUIR_ITENS As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property EXIGE_SENHA_PARA_LIMPAR_TELA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property FISCAL_IMPRIMIR_TICKET_AUTOMATICAMENTE As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property FISCAL_ORDEM_TICKET As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    ''' <summary>The message printed at the foot of the fiscal coupon.</summary>
    Public Property FISCAL_MENSAGEM_RODAPE As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar_Campo(value)
        End Set
    End Property

    ''' <summary>The sale's seller is printed at the foot of the fiscal coupon.</summary>
    Public Property FISCAL_IMPRIMIR_VENDEDOR As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    ''' <summary>Who pays a sale's freight (Opcoes_Frete_Pago_Por's code, compared as a number): Sem_Opcao until another is chosen.</summary>
    Public Property FRETE_PAGO_POR As String
        Get
            Return Ler("0")
        End Get
        Set(value As String)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property HABILITA_TROCAR_USUARIO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property IMPORTAR_PRODUTOS_VENDEDOR_ATUAL As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property IMPRIME_TICKET_AUTOMATICO_GRAVAR As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property IMPRIME_TICKET_AUTOMATICO_RECEBER As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property IMPRIME_TICKET_GRAVAR_ESCOLHER As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property IMPRIME_TICKET_GRAVAR_FIXO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property IMPRIME_TICKET_RECEBER_ESCOLHER As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property IMPRIME_TICKET_RECEBER_FIXO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property INDICADOR_PRESENCIAL_PADRAO As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property LEITOR_NAO_PULAR As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property LIMPAR_APOS_RECEBIMENTO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property MANTER_TECNICO1 As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property MANTER_TECNICO2 As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property MODELO_NOTA_PADRAO As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property MOMENTO_EXIBIR_TELA_ATALHO As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property MOSTRAR_CONTAGEM_REGRESSIVA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property MOSTRAR_TELA_CLIENTE As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property MOSTRAR_TELA_CLIENTE_PV As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property NAO_PERMITE_EMISSAO_NOTA_ANTES_EFETIVAR As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property NAO_PERMITE_IMPORTAR_PRODUTOS As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property NAO_PERMITE_IMPORTAR_SERVICOS As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property NAO_PERMITE_IMPRESSAO_TICKET_ANTES_EFETIVAR As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property NAO_PERMITE_IMPRIMIR_APOS_DESEFETIVAR As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property NAO_PERMITE_LOTE_VENCIDO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property NAO_PERMITIR_TROCO_FORMA_PAGAMENTO_DIF_DINHEIRO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property NAO_VENDER_AVISTA_PRAZO_CLIENTE_CONTAS_ATRASO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property NAO_VENDER_CARTAO_CLIENTE_CONTAS_ATRASO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property NAO_VENDER_PRAZO_CLIENTE_CONTAS_ATRASO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property OBRIGATORIEDADE_IMPRESSAO_RECIBO As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property OPERACAO_ENTRADA_TROCA_SIMPLIFICADA As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property ORDEM_CAIXA_PADRAO As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property ORDEM_CLI_FOR_PADRAO As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property ORDEM_CONTAS_BANCARIAS_PADRAO As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property ORDEM_LAYOUT_FIXO_GRAVAR As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property ORDEM_LAYOUT_FIXO_RECEBER As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property ORDEM_OPERACAO_PADRAO As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property ORDEM_TABELA_PADRAO As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property ORDEM_VENDEDOR1_PADRAO As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property ORDEM_VENDEDOR2_PADRAO As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PARCELAMENTO_PERMITE_ALTERAR_INTERVALO_PADRAO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PARCELAMENTO_PERMITE_ALTERAR_TIPO_PARCELAMENTO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PARCELAMENTO_PRAZO_PADRAO As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PARCELAMENTO_QUANTIDADE_MAXIMA_DIAS As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PARCELAMENTO_QUANTIDADE_MAXIMA_PARCELAS As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    ''' <summary>The least value an installment of a sale may have (0: no minimum).</summary>
    Public Property PARCELAMENTO_VALOR_MINIMO_PARCELA As Decimal
        Get
            Return Ler(0D)
        End Get
        Set(value As Decimal)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PARCELAMENTO_TIPO_INTERVALO As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PARCELAMENTO_TIPO_PARCELAMENTO As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar_Campo(value)
        End Set
    End Property

    ''' <summary>Whether the customer's credit limit is checked when he is typed on a sale.</summary>
    Public Property VERIFICA_LIMITE_CREDITO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PERGUNTA_TRANSFROMAR_TROCO_EM_CREDITO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PERMITE_ALTERAR_INFORMACOES_RECIBO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PERMITE_ALTERAR_PRECO_LANCADO_TROCA_SIMPLIFICADA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PERMITE_ALTERAR_QTD_LANCADO_TROCA_SIMPLIFICADA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PERMITE_DIGITAR_PRODUTOS_PRECOS_TROCA_SIMPLIFICADA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PERMITE_ENCONTRAR_VENDA_TROCA_SIMPLIFICADA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PERMITE_TROCA_SIMPLIFICADA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PERMITIR_SERVICOS As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PERMITIR_VER_CONTAS_EM_ATRASO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PLANO_CONTAS_TROCA_SIMPLIFICADA As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PLANO_DE_CONTAS_FRETE_PADRAO As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PLANO_DE_CONTAS_PADRAO As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PRAZO_DIAS_APOS_VENCIMENTO_CONSIDERAR_ATRASO As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PRODUTO_LOTE_UM_POR_LINHA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PRODUTO_SERIE_UM_POR_LINHA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property PUXA_PRECO_TABELA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property QTDE_CONTAGEM_REGRESSIVA As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property QTDE_MAX_PARCELAS_CARTAO_CREDITO As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property RECEBIMENTO_BOLETO_USAR_CADASTRO_CLIENTE As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property RECEBIMENTO_BOLETO_USAR_CONTA_CONFIGURADA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property REVERIFICA_ESTOQUE_AO_GRAVAR As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property TEMPERATURA_DESPACHO_ARGOX As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property TIPOS_RECEBIMENTO_POSSIVEIS_BOLETO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property TIPOS_RECEBIMENTO_POSSIVEIS_CARNE As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property TIPOS_RECEBIMENTO_POSSIVEIS_CARTAO_CONVENIO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property TIPOS_RECEBIMENTO_POSSIVEIS_CARTAO_CREDITO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property TIPOS_RECEBIMENTO_POSSIVEIS_CARTAO_DEBITO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property TIPOS_RECEBIMENTO_POSSIVEIS_CARTEIRA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property TIPOS_RECEBIMENTO_POSSIVEIS_CHEQUE As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property TIPOS_RECEBIMENTO_POSSIVEIS_CONTA_BANCARIA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property TIPOS_RECEBIMENTO_POSSIVEIS_CONTA_CLIENTE As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property TIPOS_RECEBIMENTO_POSSIVEIS_CREDITO_ANTERIOR_CLIENTE As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property TIPOS_RECEBIMENTO_POSSIVEIS_VALE As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property UNIR_ITENS_DUPLICADOS As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property USAR_TELA_ENTRADA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_CABECALHO_SEQUENCIA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_CABECALHO_TABELA_PRECO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_CABECALHO_VENDEDOR1 As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_CABECALHO_VENDEDOR2 As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_PROD_SERV_ACRESCIMO_PERC As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_PROD_SERV_ACRESCIMO_VALOR As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_PROD_SERV_CAIXAS_COM As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_PROD_SERV_COMISSIONADO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_PROD_SERV_COMPLEMENTO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_PROD_SERV_DESCONTO_PERC As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_PROD_SERV_DESCONTO_VALOR As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_PROD_SERV_ETIQUETA As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_PROD_SERV_FCI As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_PROD_SERV_FOTO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_PROD_SERV_ITEM_PEDIDO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_PROD_SERV_PEDIDO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_PROD_SERV_PERC_ICMS As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_PROD_SERV_PERC_IPI As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_PROD_SERV_PRECO_FINAL As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_PROD_SERV_PRECO_TOTAL As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_PROD_SERV_RECOPI As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_PROD_SERV_TABELA_PRECO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_PROD_SERV_TECNICO1 As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_PROD_SERV_TECNICO2 As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_PROD_SERV_VENDEDOR1 As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_PROD_SERV_VENDEDOR2 As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    Public Property VISUALIZAR_QTDE_ESTOQUE As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property
End Class
