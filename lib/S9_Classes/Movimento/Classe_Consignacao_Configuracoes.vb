Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The settings of the consignment settlement of outputs or of inputs (Entrada_Saida), kept per branch: the kinds of
''' settlement allowed (detailed, summarised), the default operations of the documents a settlement makes (sale or
''' purchase of the consigned goods, return, new consignment) and whether each is posted at once (EFETIVAR_*), the
''' options of the summarised settlement and of the reader (what the goods not read become), the prices used, and
''' whether the operations are hidden on the summary (OCULTAR_OPERACOES).
''' </summary>
Public Class Classe_Consignacao_Configuracoes
    Inherits Classe_Configuracoes_Filtros

    Public ReadOnly Property Entrada_Saida As Enumerador.Tipos_Operacao

    Public ReadOnly Property Detalhe_Operacao_Compra_Venda As New Detalhes_Sub_Tabela(Of Operacoes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Operacao_Devolucao As New Detalhes_Sub_Tabela(Of Operacoes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Operacao_Consignacao As New Detalhes_Sub_Tabela(Of Operacoes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    ''' <summary>The operation of the consignments settled (those the search reads).</summary>
    Public ReadOnly Property Detalhe_Operacao_Saida As New Detalhes_Sub_Tabela(Of Operacoes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Sub New(Entrada_Saida As Enumerador.Tipos_Operacao)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Ordem_De(Ambiente.Filial_Atual.Instancia), 0,
                   If(Entrada_Saida = Enumerador.Tipos_Operacao.Entrada, "Consignacao_Acerto_Entrada", "Consignacao_Acerto_Saida"), "", True)
        Me.Entrada_Saida = Entrada_Saida
        Ligar_Operacoes()
    End Sub

    Private Sub Ligar_Operacoes()
        For Each Par In Operacoes()
            Dim Campo = Par.Key, Detalhe = Par.Value
            If Valor_Campo_Tipado(Campo, 0) <> 0 Then Detalhe.Valor_Salvar = Valor_Campo_Tipado(Campo, 0)
            AddHandler Detalhe.Valor_SalvarChanged, Sub() Valor_Campo(Campo) = Ordem(Detalhe)
        Next
    End Sub

    Private Function Operacoes() As Dictionary(Of String, Detalhes_Sub_Tabela)
        Return New Dictionary(Of String, Detalhes_Sub_Tabela) From {
            {"Ordem_Operacao_Compra_Venda", Detalhe_Operacao_Compra_Venda}, {"Ordem_Operacao_Devolucao", Detalhe_Operacao_Devolucao},
            {"Ordem_Operacao_Consignacao", Detalhe_Operacao_Consignacao}, {"Ordem_Operacao_Saida", Detalhe_Operacao_Saida}}
    End Function

    Friend Shared Function Ordem(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    Private Function Opcao(Padrao As Boolean, <Runtime.CompilerServices.CallerMemberName> Optional Campo As String = Nothing) As Boolean
        Return Valor_Campo_Tipado(Campo, Padrao)
    End Function

    Private Sub Gravar_Opcao(Valor As Boolean, Campo As String)
        Valor_Campo(Campo) = Valor
    End Sub

#Region "Options"

    Public Property PERMITE_ACERTO_DETALHADO As Boolean
        Get
            Return Opcao(True)
        End Get
        Set(value As Boolean)
            Gravar_Opcao(value, "PERMITE_ACERTO_DETALHADO")
        End Set
    End Property

    Public Property PERMITE_ACERTO_RESUMIDO As Boolean
        Get
            Return Opcao(True)
        End Get
        Set(value As Boolean)
            Gravar_Opcao(value, "PERMITE_ACERTO_RESUMIDO")
        End Set
    End Property

    Public Property EFETIVAR_COMPRA_VENDA As Boolean
        Get
            Return Opcao(True)
        End Get
        Set(value As Boolean)
            Gravar_Opcao(value, "EFETIVAR_COMPRA_VENDA")
        End Set
    End Property

    Public Property EFETIVAR_DEVOLUCAO As Boolean
        Get
            Return Opcao(True)
        End Get
        Set(value As Boolean)
            Gravar_Opcao(value, "EFETIVAR_DEVOLUCAO")
        End Set
    End Property

    Public Property EFETIVAR_NOVA_CONSIGNACAO As Boolean
        Get
            Return Opcao(True)
        End Get
        Set(value As Boolean)
            Gravar_Opcao(value, "EFETIVAR_NOVA_CONSIGNACAO")
        End Set
    End Property

    Public Property OCULTAR_OPERACOES As Boolean
        Get
            Return Opcao(False)
        End Get
        Set(value As Boolean)
            Gravar_Opcao(value, "OCULTAR_OPERACOES")
        End Set
    End Property

    ''' <summary>Summarised settlement: the goods not informed may stay as balance (new consignment).</summary>
    Public Property RESUMIDO_SALDO As Boolean
        Get
            Return Opcao(True)
        End Get
        Set(value As Boolean)
            Gravar_Opcao(value, "RESUMIDO_SALDO")
        End Set
    End Property

    ''' <summary>Summarised settlement: the goods not informed may be sold.</summary>
    Public Property RESUMIDO_VENDA As Boolean
        Get
            Return Opcao(True)
        End Get
        Set(value As Boolean)
            Gravar_Opcao(value, "RESUMIDO_VENDA")
        End Set
    End Property

    ''' <summary>Summarised settlement: the goods not informed may be returned.</summary>
    Public Property RESUMIDO_DEVOLUCAO As Boolean
        Get
            Return Opcao(True)
        End Get
        Set(value As Boolean)
            Gravar_Opcao(value, "RESUMIDO_DEVOLUCAO")
        End Set
    End Property

    ''' <summary>Whether the reader mode given (Leitura_Devolucao_Saldo ...) is allowed.</summary>
    Public Property LEITOR_PERMITIDO(Modo As Classe_Consignacao.Leitura) As Boolean
        Get
            Return Valor_Campo_Tipado("LEITOR_" & Modo.ToString().ToUpperInvariant(), True)
        End Get
        Set(value As Boolean)
            Valor_Campo("LEITOR_" & Modo.ToString().ToUpperInvariant()) = value
        End Set
    End Property

    ''' <summary>The consignments are settled at the price of their own price table.</summary>
    Public Property USAR_PRECO_CONSIGNACAO As Boolean
        Get
            Return Opcao(True)
        End Get
        Set(value As Boolean)
            Gravar_Opcao(value, "USAR_PRECO_CONSIGNACAO")
        End Set
    End Property

    ''' <summary>A price table may be chosen for the consignments without one.</summary>
    Public Property USAR_PRECO_TABELA As Boolean
        Get
            Return Opcao(True)
        End Get
        Set(value As Boolean)
            Gravar_Opcao(value, "USAR_PRECO_TABELA")
        End Set
    End Property

#End Region

    ''' <summary>Reads the settings stored (the ones not yet written are dropped).</summary>
    Public Sub Carregar_Configuracoes_Anteriores()
        Cancela_Alteracoes()
    End Sub

    ''' <summary>Drops the changes not written: new settings are taken out, changed ones read again.</summary>
    Public Sub Cancela_Alteracoes()
        For Each Entrada In Contexto_Lista.ChangeTracker.Entries(Of Configuracoes_Filtros)().ToList()
            Select Case Entrada.State
                Case Entity.EntityState.Added
                    Lista.Remove(Entrada.Entity)
                    Entrada.State = Entity.EntityState.Detached
                Case Entity.EntityState.Modified
                    Entrada.Reload()
            End Select
        Next
        For Each Par In Operacoes()
            Par.Value.Desabilita_Buscas = False
            Par.Value.Valor_Salvar = If(Valor_Campo_Tipado(Par.Key, 0) = 0, Nothing, CObj(Valor_Campo_Tipado(Par.Key, 0)))
        Next
        Envia_Propriedade_Alterada("")
    End Sub

    ''' <summary>
    ''' A kind of settlement must be allowed, the three default operations set, an option of the summarised settlement
    ''' and of the reader chosen, and a way to price the goods.
    ''' </summary>
    Public Sub Validar_Configuracoes()
        Dim Entrada = Entrada_Saida = Enumerador.Tipos_Operacao.Entrada
        If Not PERMITE_ACERTO_DETALHADO AndAlso Not PERMITE_ACERTO_RESUMIDO Then Throw New Campo_Obrigatorio_Branco("Tipo de Acerto Permitido", "Selecione ao menos um tipo de acerto permitido.")
        If Ordem(Detalhe_Operacao_Compra_Venda) = 0 Then Throw New Campo_Obrigatorio_Branco("Operação de Compra/Venda Padrão", "O campo 'Operação de " & If(Entrada, "Compra", "Venda") & " Padrão' deve ser preenchido.")
        If Ordem(Detalhe_Operacao_Devolucao) = 0 Then Throw New Campo_Obrigatorio_Branco("Operação de devolução Padrão", "O campo 'Operação de Devolução Padrão' deve ser preenchido.")
        If Ordem(Detalhe_Operacao_Consignacao) = 0 Then Throw New Campo_Obrigatorio_Branco("Operação de Nova consignação Padrão", "O campo 'Operação de Nova Consignação Padrão' deve ser preenchido.")
        If PERMITE_ACERTO_RESUMIDO AndAlso Not (RESUMIDO_SALDO OrElse RESUMIDO_VENDA OrElse RESUMIDO_DEVOLUCAO) Then
            Throw New Campo_Obrigatorio_Branco("Opções Permitidas para o Acerto Resumido", "Selecione ao menos uma opção permitida para o acerto resumido.")
        End If
        If PERMITE_ACERTO_RESUMIDO AndAlso Not [Enum].GetValues(GetType(Classe_Consignacao.Leitura)).Cast(Of Classe_Consignacao.Leitura)().Where(Function(M) M <> Classe_Consignacao.Leitura.Nenhuma).Any(Function(M) LEITOR_PERMITIDO(M)) Then
            Throw New Campo_Obrigatorio_Branco("Opções Permitidas para o Acerto Resumido com Leitor", "Selecione ao menos uma opção permitida para o acerto resumido com leitor.")
        End If
        If Not USAR_PRECO_CONSIGNACAO AndAlso Not USAR_PRECO_TABELA Then Throw New Campo_Incorreto("Nenhum uso de preço", "Selecione ao menos um uso de preço para o acerto.")
    End Sub

    ''' <summary>Writes the settings.</summary>
    Public Sub Salvar_Configuracoes()
        Gravar_Lista()
    End Sub

End Class
