Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' A movement (sale, purchase, service order, transfer ...): its row (table Movimento), its items
''' (Controlador_Itens) and operation (Controlador_Operacoes). Gravar_Linha totals the items into the
''' movement and writes both; Acha1 reads the movement with its items. The screens of each kind of
''' movement use a controller derived from Classe_Movimento(Of item, item controller).
''' </summary>
Public MustInherit Class Classe_Movimento
    Inherits S9Classe_Dados(Of Movimento)
    Implements IClasse_Dados_Busca_Simples

    Private _Tipo_Tela As S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento
    Private _Movimento_Alterado As Boolean
    Private WithEvents _Controlador_Operacoes As Classe_Operacoes_Movimento
    Private _Configuracoes_Movimento As Classe_Configuracoes_Tela_Saida
    Private _Permissoes_Movimento As Classe_Movimento_Saidas_Permissoes_Func
    Private _Controlador_Filtros As Classe_Configuracoes_Filtros_Movimento
    Private _Controlador_Movimento_NFe As Classe_Movimento_NFe
    Private _Controlador_Movimento_Entrega As Classe_Movimento_Entrega
    Private _Controlador_Formas_Recebimento_Pagamento As Classe_Formas_Recebimento_Pagamento_v2
    Private _Texto_Pesquisa As String = ""
    Private _Controlador_Cli_For As Classe_Cli_For_Movimento
    Private _Controlador_Comissionado As Classe_Cli_For_Movimento
    Private _Controlador_Vendedor_1 As Classe_Funcionarios
    Private _Controlador_Vendedor_2 As Classe_Funcionarios
    Private _Controlador_Documentos_Fiscais As Classe_Movimento_Documentos_Fiscais
    Private _Controlador_DAV As Classe_Movimento_DAV
    Private _Controlador_Checkout As Classe_Movimento_Checkout

    Public Event Gravacao_Concluida(Erro As Exception)
    ''' <summary>The movement's items were read with it (Acha1).</summary>
    Public Event Controlador_Itens_Pesquisa_Concluida()
    Public Event Concluiu_Acha1_Operacao()
    ''' <summary>The operation changed, so whether its notes are called attention to may have too (Controlador_Operacoes.Exibir_Detalhes).</summary>
    Public Event Exibir_Detalhe_Operacao_Mudou()
    Public Event Concluiu_Acha1_Cli_For()
    Public Event Configuracoes_Carregadas()
    Public Event Serie_Linha_Ocorreu_Erro(ex As Exception)
    Public Event Lote_Linha_Ocorreu_Erro(ex As Exception)
    Public Event Confirmar_Desefetivacao(Argumento As Confirmar_DesefetivacaoEventArgs)

    ''' <summary>Asks the screen whether an effected movement may be undone.</summary>
    Public Class Confirmar_DesefetivacaoEventArgs
        Inherits EventArgs
        ''' <summary>Text added to the question shown to the user.</summary>
        Public Property Mensagem_Complementar As String = ""
        ''' <summary>Set by the screen when the user refuses.</summary>
        Public Property Cancelar As Boolean
    End Class

    ''' <summary>An item the operation swap could not apply to, with the reason.</summary>
    Public Class Erro_Troca_Operacao
        Public Property Item As Movimento_Item
        Public Property Mensagem As String
    End Class

    Protected Sub New(Tipo_Tela As S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento)
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        _Tipo_Tela = Tipo_Tela
    End Sub

#Region "Controladores"
    ''' <summary>The items of the movement.</summary>
    Public ReadOnly Property Controlador_Itens As Classe_Movimento_Item
        Get
            Return Itens()
        End Get
    End Property

    Protected MustOverride Function Itens() As Classe_Movimento_Item

    ''' <summary>
    ''' The operation of the movement (the operation row; its kind is Linha.Tipo_Operacao): an empty row (Ordem 0) until one
    ''' is chosen, as the customer and sellers are, which the screens and their start panels read when they are built.
    ''' </summary>
    Public Property Controlador_Operacoes As Classe_Operacoes_Movimento
        Get
            If _Controlador_Operacoes Is Nothing Then
                Dim Controlador = Criar_Controlador_Operacoes()
                Controlador.Linha = New Operacoes
                _Controlador_Operacoes = Controlador
            End If
            Return _Controlador_Operacoes
        End Get
        Set(value As Classe_Operacoes_Movimento)
            _Controlador_Operacoes = value
        End Set
    End Property

    ''' <summary>The customer (sale) or supplier (purchase) of the movement (Linha.Ordem_Cli_For).</summary>
    Public ReadOnly Property Controlador_Cli_For As Classe_Cli_For_Movimento
        Get
            If _Controlador_Cli_For Is Nothing Then _Controlador_Cli_For = New Classe_Cli_For_Movimento
            Return _Controlador_Cli_For
        End Get
    End Property

    ''' <summary>The commissioned person of the movement.</summary>
    Public ReadOnly Property Controlador_Comissionado As Classe_Cli_For_Movimento
        Get
            If _Controlador_Comissionado Is Nothing Then _Controlador_Comissionado = New Classe_Cli_For_Movimento
            Return _Controlador_Comissionado
        End Get
    End Property

    ''' <summary>The first seller of the movement (Linha.Ordem_Vendedor1).</summary>
    Public ReadOnly Property Controlador_Vendedor_1 As Classe_Funcionarios
        Get
            If _Controlador_Vendedor_1 Is Nothing Then _Controlador_Vendedor_1 = New Classe_Funcionarios
            Return _Controlador_Vendedor_1
        End Get
    End Property

    ''' <summary>The second seller of the movement (Linha.Ordem_Vendedor2).</summary>
    Public ReadOnly Property Controlador_Vendedor_2 As Classe_Funcionarios
        Get
            If _Controlador_Vendedor_2 Is Nothing Then _Controlador_Vendedor_2 = New Classe_Funcionarios
            Return _Controlador_Vendedor_2
        End Get
    End Property

    Private _Controlador_Operador As Classe_Funcionarios

    ''' <summary>The employee entering the movement: the current user, until Troca_Operador names another.</summary>
    Public ReadOnly Property Controlador_Operador As Classe_Funcionarios
        Get
            If _Controlador_Operador Is Nothing Then
                _Controlador_Operador = New Classe_Funcionarios
                Dim Usuario = Ambiente.Usuario_Atual.Instancia
                If Usuario Is Nothing OrElse Not _Controlador_Operador.Acha1(CLng(Usuario.Ordem)) Then _Controlador_Operador.Nova_Linha()
            End If
            Return _Controlador_Operador
        End Get
    End Property

    ''' <summary>Makes the employee of key Ordem the one entering the movement.</summary>
    Public Sub Troca_Operador(Ordem As Integer)
        If Not Controlador_Operador.Acha1(Ordem) Then Throw New Campo_Incorreto("Operador", "Funcionário não encontrado.")
    End Sub

    ''' <summary>Makes the employee of key Ordem the movement's first seller: every item, those entered, the one being entered and the next, takes him.</summary>
    Public Sub Troca_Vendedor1(Ordem As Integer)
        If Not Controlador_Vendedor_1.Acha1(Ordem) Then Throw New Campo_Incorreto("Vendedor 1", "Funcionário não encontrado.")
        Linha.Ordem_Vendedor1 = Ordem
        For Each Item In Controlador_Itens.Lista_Sem_Excluidos
            Item.Linha_Banco_Dados.Ordem_Vendedor = Ordem : Item.Linha_Banco_Dados.Codigo_Vendedor = Controlador_Vendedor_1.Linha.Codigo : Item.Linha_Banco_Dados.Nome_Vendedor = Controlador_Vendedor_1.Linha.Nome
        Next
        Padroes_Proximo_Item()
        Movimento_Alterado = True
    End Sub

    ''' <summary>Makes the employee of key Ordem the movement's second seller: every item takes him, as with Troca_Vendedor1.</summary>
    Public Sub Troca_Vendedor2(Ordem As Integer)
        If Not Controlador_Vendedor_2.Acha1(Ordem) Then Throw New Campo_Incorreto("Vendedor 2", "Funcionário não encontrado.")
        Linha.Ordem_Vendedor2 = Ordem
        For Each Item In Controlador_Itens.Lista_Sem_Excluidos
            Item.Linha_Banco_Dados.Ordem_Vendedor2 = Ordem : Item.Linha_Banco_Dados.Codigo_Vendedor2 = Controlador_Vendedor_2.Linha.Codigo : Item.Linha_Banco_Dados.Nome_Vendedor2 = Controlador_Vendedor_2.Linha.Nome
        Next
        Padroes_Proximo_Item()
        Movimento_Alterado = True
    End Sub

    ''' <summary>Makes the customer/supplier of key Ordem the movement's commissioned person (the item being entered and the next take him).</summary>
    Public Sub Troca_Comissionado(Ordem As Integer)
        If Not Controlador_Comissionado.Acha1_Movimento_Ordem(Ordem) Then Throw New Campo_Incorreto("Comissionado", "Comissionado não encontrado.")
        Padroes_Proximo_Item()
        Movimento_Alterado = True
    End Sub

    ''' <summary>The fiscal documents issued for the movement.</summary>
    Public ReadOnly Property Controlador_Documentos_Fiscais As Classe_Movimento_Documentos_Fiscais
        Get
            If _Controlador_Documentos_Fiscais Is Nothing Then _Controlador_Documentos_Fiscais = New Classe_Movimento_Documentos_Fiscais
            Return _Controlador_Documentos_Fiscais
        End Get
    End Property

    ''' <summary>Who holds the movement open and who waits for it.</summary>
    Public ReadOnly Property Controlador_Checkout As Classe_Movimento_Checkout
        Get
            If _Controlador_Checkout Is Nothing Then _Controlador_Checkout = New Classe_Movimento_Checkout(Me)
            Return _Controlador_Checkout
        End Get
    End Property

    ''' <summary>The DAV-OS data of the movement, read on first use and written with it.</summary>
    Public ReadOnly Property Controlador_DAV As Classe_Movimento_DAV
        Get
            If _Controlador_DAV Is Nothing Then
                _Controlador_DAV = New Classe_Movimento_DAV
                _Controlador_DAV.Pesquisar(If(Linha Is Nothing, 0, Linha.Ordem))
            End If
            Return _Controlador_DAV
        End Get
    End Property

    Private _Controlador_Documentos_Fiscais_Referenciados As Classe_Movimento_Documentos_Fiscais_Referenciados

    ''' <summary>The fiscal documents the movement's note references (set its Ordem_Movimento to read them).</summary>
    Public ReadOnly Property Controlador_Documentos_Fiscais_Referenciados As Classe_Movimento_Documentos_Fiscais_Referenciados
        Get
            If _Controlador_Documentos_Fiscais_Referenciados Is Nothing Then _Controlador_Documentos_Fiscais_Referenciados = New Classe_Movimento_Documentos_Fiscais_Referenciados
            Return _Controlador_Documentos_Fiscais_Referenciados
        End Get
    End Property

    Private _Controlador_Importacao_XML As Classe_Importacao_XML
    Private _Importacao_XML_Ativo As Boolean = True

    ''' <summary>The import of a supplier's NF-e XML into the movement.</summary>
    Public ReadOnly Property Controlador_Importacao_XML As Classe_Importacao_XML
        Get
            If _Controlador_Importacao_XML Is Nothing Then _Controlador_Importacao_XML = New Classe_Importacao_XML(Me)
            Return _Controlador_Importacao_XML
        End Get
    End Property

    ''' <summary>Whether a note's XML may be opened (False while one read waits to be imported).</summary>
    Public Property Importacao_XML_Ativo As Boolean
        Get
            Return _Importacao_XML_Ativo
        End Get
        Set(value As Boolean)
            _Importacao_XML_Ativo = value
            Envia_Propriedade_Alterada("Importacao_XML_Ativo")
        End Set
    End Property

    Private _Controlador_Conhecimentos_Frete As Classe_Movimento_Documentos_Fiscais_Conhecimento_Frete

    ''' <summary>The freight bills of the movement's goods.</summary>
    Public ReadOnly Property Controlador_Conhecimentos_Frete As Classe_Movimento_Documentos_Fiscais_Conhecimento_Frete
        Get
            If _Controlador_Conhecimentos_Frete Is Nothing Then _Controlador_Conhecimentos_Frete = New Classe_Movimento_Documentos_Fiscais_Conhecimento_Frete
            Return _Controlador_Conhecimentos_Frete
        End Get
    End Property

    Private _Controlador_Dados_NFSe As Classe_Movimento_Dados_NFSe

    ''' <summary>The NFS-e data of the movement, read on first use.</summary>
    Public ReadOnly Property Controlador_Dados_NFSe As Classe_Movimento_Dados_NFSe
        Get
            If _Controlador_Dados_NFSe Is Nothing Then
                _Controlador_Dados_NFSe = New Classe_Movimento_Dados_NFSe
                _Controlador_Dados_NFSe.Ordem_Movimento = If(Linha Is Nothing, 0, Linha.Ordem)
            End If
            Return _Controlador_Dados_NFSe
        End Get
    End Property

    ''' <summary>The settings of the movement's screen, read on first use (Configuracoes_Carregadas).</summary>
    Public ReadOnly Property Configuracoes_Movimento As Classe_Configuracoes_Tela_Saida
        Get
            If _Configuracoes_Movimento Is Nothing Then
                _Configuracoes_Movimento = Criar_Configuracoes()
                RaiseEvent Configuracoes_Carregadas()
            End If
            Return _Configuracoes_Movimento
        End Get
    End Property

    Protected Overridable Function Criar_Configuracoes() As Classe_Configuracoes_Tela_Saida
        Return New Classe_Configuracoes_Tela_Saida(_Tipo_Tela)
    End Function

    ''' <summary>How the screen's settings let a discount on the whole movement fall on promotional prices.</summary>
    Public ReadOnly Property Limite_Desconto_Preco_Promocional As S9_Ambiente.Enumerador.Movimento.Desconto_Precos_Promocionais
        Get
            Return CType(Configuracoes_Movimento.DESCONTO_PRECOS_PROMOCIONAIS, S9_Ambiente.Enumerador.Movimento.Desconto_Precos_Promocionais)
        End Get
    End Property

    ''' <summary>The cash register the screen's settings give for receiving (0: the current one).</summary>
    Public ReadOnly Property Ordem_Caixa_Padrao As Integer
        Get
            Return Configuracoes_Movimento.ORDEM_CAIXA_PADRAO
        End Get
    End Property

    ''' <summary>"Cliente" or "Fornecedor", as the screen's fields name the movement's person.</summary>
    Public ReadOnly Property Titulo_Cli_For As String
        Get
            Return If(Entrada_Saida_Enum = Tipos_Operacao.Entrada, "Fornecedor", "Cliente")
        End Get
    End Property

    ''' <summary>
    ''' Makes the customer or supplier of the key the movement's one (Concluiu_Acha1_Cli_For tells
    ''' the screen); a key not found leaves the movement without one.
    ''' </summary>
    Public Sub Inicia_Cli_For(Ordem_Cli_For As Integer)
        If Controlador_Cli_For.Acha1_Movimento_Ordem(Ordem_Cli_For) Then
            If Linha IsNot Nothing Then Linha.Ordem_Cli_For = Controlador_Cli_For.Linha.Ordem
        ElseIf Linha IsNot Nothing Then
            Linha.Ordem_Cli_For = 0
        End If
        RaiseEvent Concluiu_Acha1_Cli_For()
    End Sub

    ''' <summary>The current employee's permissions on the movement's screen.</summary>
    Public ReadOnly Property Permissoes_Movimento As Classe_Movimento_Saidas_Permissoes_Func
        Get
            If _Permissoes_Movimento Is Nothing Then _Permissoes_Movimento = Criar_Permissoes()
            Return _Permissoes_Movimento
        End Get
    End Property

    Protected Overridable Function Criar_Permissoes() As Classe_Movimento_Saidas_Permissoes_Func
        Return New Classe_Movimento_Saidas_Permissoes_Func
    End Function

    ''' <summary>The electronic note (NF-e, or NFC-e on the consumer sale screens) of the movement.</summary>
    Public ReadOnly Property Controlador_Movimento_NFe As Classe_Movimento_NFe
        Get
            If _Controlador_Movimento_NFe Is Nothing Then
                Dim Documento = If(_Tipo_Tela = S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.Saida_NFCe OrElse
                                   _Tipo_Tela = S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.Tela_Saida_NFCe_Fiscal,
                                   S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFCe, S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe)
                _Controlador_Movimento_NFe = New Classe_Movimento_NFe(Me, Documento)
                ' The screen hears the note's errors and its request for the exit date through the movement.
                AddHandler _Controlador_Movimento_NFe.Erro, Sub(ex) RaiseEvent NFe_Ocorreu_Erro(ex)
                AddHandler _Controlador_Movimento_NFe.Chama_Tela_Data_Saida, Sub() RaiseEvent Chama_Tela_Data_Saida_NFe()
            End If
            Return _Controlador_Movimento_NFe
        End Get
    End Property

    ''' <summary>
    ''' The receipt (sale) or payment (purchase) of the movement's accounts, for its customer or
    ''' supplier and branch.
    ''' </summary>
    Public ReadOnly Property Controlador_Formas_Recebimento_Pagamento As Classe_Formas_Recebimento_Pagamento_v2
        Get
            If _Controlador_Formas_Recebimento_Pagamento Is Nothing Then
                _Controlador_Formas_Recebimento_Pagamento = New Classe_Formas_Recebimento_Pagamento_v2(
                    If(Entrada_Saida_Enum = Tipos_Operacao.Entrada, Financeiro.Pagar_Receber.Pagar, Financeiro.Pagar_Receber.Receber),
                    If(Entrada_Saida_Enum = Tipos_Operacao.Entrada, Financeiro.Tela_De_Origem.Entradas, Financeiro.Tela_De_Origem.Movimento),
                    If(Linha Is Nothing, 0, Linha.Ordem_Cli_For), If(Linha Is Nothing, 0, Linha.Ordem_Filial))
            End If
            Return _Controlador_Formas_Recebimento_Pagamento
        End Get
    End Property

    ''' <summary>The delivery of the movement, read for it on first use.</summary>
    Public ReadOnly Property Controlador_Movimento_Entrega As Classe_Movimento_Entrega
        Get
            If _Controlador_Movimento_Entrega Is Nothing Then
                _Controlador_Movimento_Entrega = New Classe_Movimento_Entrega(Me)
                _Controlador_Movimento_Entrega.Pesquisar(If(Linha Is Nothing, 0, Linha.Ordem))
            End If
            Return _Controlador_Movimento_Entrega
        End Get
    End Property

    ''' <summary>
    ''' A note model for the movement when it has none: the screen's default, once the operation
    ''' allows notes.
    ''' </summary>
    Public Sub Atualiza_Modelo_Nota()
        If Linha Is Nothing OrElse Not String.IsNullOrEmpty(Linha.Modelo_Nota) Then Exit Sub
        If Controlador_Operacoes.Linha IsNot Nothing AndAlso Controlador_Operacoes.Linha.Ordem <> 0 AndAlso Not Controlador_Operacoes.Linha.Permite_Nota Then Exit Sub
        Linha.Modelo_Nota = Configuracoes_Movimento.MODELO_NOTA_PADRAO
    End Sub

    ''' <summary>The buyer's presence indicator of the movement when it has none: the screen's default.</summary>
    Public Sub Atualiza_Indicador_Presencial()
        If Linha Is Nothing OrElse Not String.IsNullOrEmpty(Linha.Indicador_Presencial) Then Exit Sub
        Linha.Indicador_Presencial = Configuracoes_Movimento.INDICADOR_PRESENCIAL_PADRAO
    End Sub

    Protected Overridable Function Criar_Controlador_Operacoes() As Classe_Operacoes_Movimento
        If Entrada_Saida_Enum = Tipos_Operacao.Entrada Then Return New Classe_Operacoes_Movimento_Entrada
        Return New Classe_Operacoes_Movimento_Saida
    End Function
#End Region

#Region "Busca"
    ''' <summary>The filters of the screen's movement search, read on first use.</summary>
    Public ReadOnly Property Controlador_Filtros As Classe_Configuracoes_Filtros_Movimento
        Get
            If _Controlador_Filtros Is Nothing Then _Controlador_Filtros = New Classe_Configuracoes_Filtros_Movimento("Busca_" & _Tipo_Tela.ToString)
            Return _Controlador_Filtros
        End Get
    End Property

    ''' <summary>Searches the movements of the screen's direction whose number or person matches the text, within the filters.</summary>
    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        _Texto_Pesquisa = If(Texto, "")
        MyBase.Pesquisar()
    End Sub

    ''' <summary>The text of the last Pesquisar.</summary>
    Protected ReadOnly Property Texto_Pesquisa As String
        Get
            Return _Texto_Pesquisa
        End Get
    End Property

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Tipo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Entrada_Saida_Enum))
        Dim Consulta = Contexto_Pesquisa.Set(Of View_Movimento_Pesquisa)().Where(Function(M) M.Entrada_Saida = Tipo)
        Return Controlador_Filtros.Filtrar(Consulta, _Texto_Pesquisa, Contexto_Pesquisa.Set(Of View_Movimento_Prod_Serv)(), Contexto_Pesquisa.Set(Of Movimento_Documentos_Fiscais)(), Contexto_Pesquisa.Set(Of Movimento)()).OrderByDescending(Function(M) M.Data).ThenByDescending(Function(M) M.Ordem_Movimento)
    End Function
#End Region

#Region "Conexão"
    ''' <summary>Whether the database of the connection given answers (it is opened and closed at once).</summary>
    Public Function Existe_Conexao(Conexao As String) As Boolean
        If String.IsNullOrWhiteSpace(Conexao) Then Return False
        Try
            Dim Dados As New SqlClient.SqlConnectionStringBuilder(Conexao) With {.ConnectTimeout = 5}
            Using Conexao_Teste As New SqlClient.SqlConnection(Dados.ConnectionString)
                Conexao_Teste.Open()
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Makes the movement and the controllers it has opened work on the database of the connection given (the
    ''' offline database when the main one cannot be reached).
    ''' </summary>
    Public Sub Trocar_Conexao_Controladores(Conexao As String)
        Trocar_Conexao(Conexao)
        For Each Controlador As Object In {_Controlador_Operacoes, _Controlador_Cli_For, _Controlador_Comissionado, _Controlador_Vendedor_1,
                                           _Controlador_Vendedor_2, _Controlador_Operador, _Controlador_Documentos_Fiscais, _Controlador_DAV,
                                           _Controlador_Documentos_Fiscais_Referenciados, _Controlador_Dados_NFSe}
            If Controlador IsNot Nothing Then Controlador.Trocar_Conexao(Conexao)
        Next
    End Sub
#End Region

#Region "Tipo"
    Public ReadOnly Property Tipo_Tela As S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento
        Get
            Return _Tipo_Tela
        End Get
    End Property

    ''' <summary>Whether the movement is an entry (purchase) or an exit (sale).</summary>
    Public MustOverride ReadOnly Property Entrada_Saida_Enum As Tipos_Operacao

    ''' <summary>"Entrada" or "Saída", as the messages write it.</summary>
    Public ReadOnly Property Entrada_Saida As String
        Get
            Return If(Entrada_Saida_Enum = Tipos_Operacao.Entrada, "Entrada", "Saída")
        End Get
    End Property

    Public ReadOnly Property Entrada_Saida_Minusculo As String
        Get
            Return Entrada_Saida.ToLower
        End Get
    End Property

    ''' <summary>"entradas" or "saídas", as the messages write them.</summary>
    Public ReadOnly Property Entrada_Saida_Minusculo_Plural As String
        Get
            Return Entrada_Saida_Minusculo & "s"
        End Get
    End Property

    Private _Totalizador_Exportacao As Movimento

    ''' <summary>A second row of totals, worked out from the items apart from the movement's own (the imported note's and the complementary note's totals).</summary>
    Public ReadOnly Property Totalizador_Exportacao As Movimento
        Get
            If _Totalizador_Exportacao Is Nothing Then _Totalizador_Exportacao = New Movimento
            Return _Totalizador_Exportacao
        End Get
    End Property

    Private Function Somar(Valor As Func(Of Movimento_Item, Decimal), Optional Servicos As Boolean? = Nothing) As Decimal
        Dim Servico = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Servico))
        Return Controlador_Itens.Lista_Sem_Excluidos.
            Where(Function(I) Not Servicos.HasValue OrElse (I.Linha_Banco_Dados.Tipo = Servico) = Servicos.Value).Sum(Valor)
    End Function

    ''' <summary>The items' freight summed into the row of totals given.</summary>
    Public Sub Calcula_Frete_Valor_Somado(Totalizador As Movimento)
        Totalizador.Frete_Valor_Somado = Somar(Function(I) I.Linha_Banco_Dados.Frete_Valor)
    End Sub

    ''' <summary>The items' accessory expenses summed into the row of totals given.</summary>
    Public Sub Calcula_Despesa_Acessoria_Somada(Totalizador As Movimento)
        Totalizador.Despesa_Acessoria = Somar(Function(I) I.Linha_Banco_Dados.Despesa_Acessoria)
    End Sub

    ''' <summary>The items' Simples Nacional ICMS credit bases summed into the row of totals given.</summary>
    Public Sub Calcula_ICMS_Simples_Base_Somado(Totalizador As Movimento)
        Totalizador.ICMS_Simples_Base_Somado = Somar(Function(I) I.Linha_Banco_Dados.ICMS_Simples_Base)
    End Sub

    ''' <summary>The items' Simples Nacional ICMS credits summed into the row of totals given.</summary>
    Public Sub Calcula_ICMS_Simples_Valor_Somado(Totalizador As Movimento)
        Totalizador.ICMS_Simples_Valor_Somado = Somar(Function(I) I.Linha_Banco_Dados.ICMS_Simples_Valor)
    End Sub

    ''' <summary>The products' totals before their discounts summed into the row of totals given.</summary>
    Public Sub Calcula_Preco_Total_Prod_Sem_Desc_Somado(Totalizador As Movimento)
        Totalizador.Preco_Total_Prod_Sem_Desconto_Somado = Somar(Function(I) I.Preco_Total_Sem_Desconto, False)
    End Sub

    ''' <summary>The services' totals before their discounts summed into the row of totals given.</summary>
    Public Sub Calcula_Preco_Total_Serv_Sem_Desc_Somado(Totalizador As Movimento)
        Totalizador.Preco_Total_Serv_Sem_Desconto_Somado = Somar(Function(I) I.Preco_Total_Sem_Desconto, True)
    End Sub

    ''' <summary>The items' discounts summed into the row of totals given.</summary>
    Public Sub Calcula_Desconto_Valor_Somado(Totalizador As Movimento)
        Totalizador.Desconto_Valor_Somado = Somar(Function(I) I.Preco_Total_Sem_Desconto - I.Preco_Total_Com_Desconto)
    End Sub

    ''' <summary>While set, Calcula_Campos_Totalizadores leaves the totals as they are (the screen sets several values first).</summary>
    Public Property FLAG_Nao_Calcular_Campos_Totalizadores As Boolean

    ''' <summary>Set by the entry screen while it fills the movement from an NF-e file; the screens then take the file's values.</summary>
    Public Property Importando_XML As Boolean

    ''' <summary>Totals the items into the movement (Totalizador Nothing) or into the row given.</summary>
    Public Sub Calcula_Campos_Totalizadores(Totalizador As Movimento)
        If FLAG_Nao_Calcular_Campos_Totalizadores Then Exit Sub
        Dim Destino = If(Totalizador, Linha)
        If Destino Is Nothing Then Exit Sub
        Totalizar(Destino, Controlador_Itens.Lista_Sem_Excluidos)
    End Sub

    ''' <summary>Whether fiscal documents were issued for the written movement.</summary>
    Public Function Existe_Documento_Fiscal_Associado() As Boolean
        If Linha Is Nothing OrElse Linha.Ordem = 0 Then Return False
        Controlador_Documentos_Fiscais.Pesquisar(Linha.Ordem)
        Return Controlador_Documentos_Fiscais.Lista IsNot Nothing AndAlso Controlador_Documentos_Fiscais.Lista.Count > 0
    End Function

    ''' <summary>Writes the movement with its items; the error of the writing is thrown to the caller.</summary>
    Public Sub Gravar()
        Dim Erro = Gravar_Erro()
        If Erro IsNot Nothing Then Throw Erro
    End Sub

    ''' <summary>Writes the movement with its items (Gravar_Linha) and returns the error the writing told (Gravacao_Concluida), Nothing when written.</summary>
    Private Function Gravar_Erro() As Exception
        Dim Erro As Exception = Nothing
        Dim Concluiu As Gravacao_ConcluidaEventHandler = Sub(ex) Erro = ex
        AddHandler Gravacao_Concluida, Concluiu
        Try
            Gravar_Linha()
        Finally
            RemoveHandler Gravacao_Concluida, Concluiu
        End Try
        Return Erro
    End Function

    ''' <summary>Whether the movement is an entry or an exit (Linha.Entrada_Saida).</summary>
    Public ReadOnly Property Tipo_Operacao As Tipos_Operacao
        Get
            If Linha Is Nothing OrElse String.IsNullOrEmpty(Linha.Entrada_Saida) Then Return Entrada_Saida_Enum
            For Each Valor As Tipos_Operacao In [Enum].GetValues(GetType(Tipos_Operacao))
                If Equals(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Valor), Linha.Entrada_Saida) Then Return Valor
            Next
            Return Entrada_Saida_Enum
        End Get
    End Property

    ''' <summary>Set when the movement or its items changed since it was read or written.</summary>
    Public Property Movimento_Alterado As Boolean
        Get
            Return _Movimento_Alterado
        End Get
        Set(value As Boolean)
            SetProperty(_Movimento_Alterado, value)
        End Set
    End Property

    ''' <summary>While set, changes to the movement's row do not mark it as changed (Movimento_Alterado).</summary>
    Public Property Desabilita_Verificador_Movimento_Alterado As Boolean

    ''' <summary>The movement; a change to any of its fields marks it as changed.</summary>
    Public Overrides Property Linha As Movimento
        Get
            Return MyBase.Linha
        End Get
        Set(value As Movimento)
            If MyBase.Linha IsNot Nothing Then RemoveHandler MyBase.Linha.PropertyChanged, AddressOf Linha_Alterada
            MyBase.Linha = value
            If value IsNot Nothing Then AddHandler value.PropertyChanged, AddressOf Linha_Alterada
            If value IsNot Nothing AndAlso value.Detalhe_Descontos_Sobre_Itens Is Nothing Then value.Detalhe_Descontos_Sobre_Itens = New Classe_Movimento_Descontos_Sobre_Itens(Me)
        End Set
    End Property

    Private Sub Linha_Alterada(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
        If Not Desabilita_Verificador_Movimento_Alterado Then Movimento_Alterado = True
        If e.PropertyName = "Ordem_Tabela_Preco" AndAlso Atualizar_Precos Then Aplicar_Tabela_Preco(DirectCast(sender, Movimento).Ordem_Tabela_Preco)
        ' The freight typed as paid apart is shared among the products as the freight of the invoice is (Configurar_Impostos_Itens).
        If e.PropertyName = "Frete_Valor_Separado_Somado" Then Controlador_Itens.Configurar_Impostos_Itens()
    End Sub

    ''' <summary>
    ''' While set, a new price table of the movement (Linha.Ordem_Tabela_Preco) gives its items that
    ''' table's prices; the screens clear it when the settings keep the items' prices.
    ''' </summary>
    Public Property Atualizar_Precos As Boolean = True

    ''' <summary>Set while the movement search is used to bring another movement's items into this one.</summary>
    Public Property Busca_Importacao_Itens As Boolean

    ''' <summary>
    ''' Gives the movement's items the prices of the price table given (items whose product has no price there keep theirs); a
    ''' sale's items take a promotion of the table running today, as an item typed on it does (Movimento_Item.Acha_Produto).
    ''' </summary>
    Public Sub Aplicar_Tabela_Preco(Ordem_Tabela_Preco As Integer)
        If Ordem_Tabela_Preco = 0 Then Exit Sub
        Dim Itens = Controlador_Itens.Lista_Sem_Excluidos
        Dim Produtos = Itens.Where(Function(I) I.Linha_Banco_Dados.Ordem_Prod_Serv.HasValue).Select(Function(I) I.Linha_Banco_Dados.Ordem_Prod_Serv.Value).Distinct().ToList()
        If Produtos.Count = 0 Then Exit Sub
        Dim Precos As Dictionary(Of Integer, Decimal)
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Precos = Contexto.Set(Of Prod_Serv_Precos)().Where(Function(P) P.Ordem_Tabela_Preco = Ordem_Tabela_Preco AndAlso Produtos.Contains(P.Ordem_Prod_Serv)).
                        ToList().GroupBy(Function(P) P.Ordem_Prod_Serv).ToDictionary(Function(G) G.Key, Function(G) G.First().Preco)
        End Using
        Dim Promocoes As New Dictionary(Of Integer, Decimal)
        Dim Prod_Serv As New Classe_ProdServ
        For Each Produto In If(Itens.OfType(Of Movimento_Item_Saida)().Any(), Produtos, New List(Of Integer))
            Prod_Serv.Buscar_Preco(Produto, Ordem_Tabela_Preco, True)
            If Prod_Serv.Controlador_Precos.Preco_Promocional Then Promocoes.Add(Produto, Prod_Serv.Controlador_Precos.Preco_Buscado)
        Next
        Aplicar_Precos(Itens, Precos, Ordem_Tabela_Preco, Promocoes)
    End Sub

    ''' <summary>Gives each item the price of its product in Promocoes, marked promotional, or else in Precos (a promotional price is kept).</summary>
    Public Shared Sub Aplicar_Precos(Itens As IEnumerable(Of Movimento_Item), Precos As IDictionary(Of Integer, Decimal), Ordem_Tabela_Preco As Integer, Optional Promocoes As IDictionary(Of Integer, Decimal) = Nothing)
        For Each Item In Itens
            Dim Linha_Item = Item.Linha_Banco_Dados
            If Linha_Item.Utilizou_Preco_Promocional OrElse Not Linha_Item.Ordem_Prod_Serv.HasValue Then Continue For
            Dim Preco As Decimal
            Linha_Item.Utilizou_Preco_Promocional = Promocoes IsNot Nothing AndAlso Promocoes.TryGetValue(Linha_Item.Ordem_Prod_Serv.Value, Preco)
            If Not Linha_Item.Utilizou_Preco_Promocional AndAlso Not Precos.TryGetValue(Linha_Item.Ordem_Prod_Serv.Value, Preco) Then Continue For
            Linha_Item.Ordem_Tabela_Preco = Ordem_Tabela_Preco
            Item.Preco_Unitario = Preco
        Next
    End Sub

#End Region

#Region "Tabela de preço e observações"
    ''' <summary>The price tables the current employee may use in the movement.</summary>
    Public Overridable ReadOnly Property Tabelas_Preco_Disponiveis As IList
        Get
            Dim Ordem_Funcionario = If(Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Usuario_Atual.Instancia.Ordem))
            Dim Local = If(Entrada_Saida_Enum = Tipos_Operacao.Entrada, Local_Tabela_Preco.Entrada_de_Itens, Local_Tabela_Preco.Saida_de_Itens)
            Return S9_Funcoes.Funcoes.Dados.Retorna_Tabelas_Preco_Liberadas(Ordem_Funcionario, Local, False)
        End Get
    End Property

    ''' <summary>Refuses a price table that was not chosen or that the employee may not use.</summary>
    Public Sub Valida_Troca_Tabela(Ordem_Tabela_Preco As Integer)
        If Ordem_Tabela_Preco = 0 Then Throw New Campo_Obrigatorio_Branco("Nome_Tabela", "Informe a tabela de preço.")
        Dim Liberadas = Tabelas_Preco_Disponiveis.Cast(Of View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco)()
        If Not Liberadas.Any(Function(T) T.Ordem = Ordem_Tabela_Preco) Then
            Throw New Campo_Incorreto("Nome_Tabela", "A tabela de preço escolhida não está liberada para o funcionário.")
        End If
    End Sub

    ''' <summary>Refuses to write a movement whose operation is still the empty row (none chosen), as the start panels refuse it.</summary>
    Public Sub Verificar_Operacao_Escolhida()
        If Controlador_Operacoes.Linha Is Nothing OrElse Controlador_Operacoes.Linha.Ordem = 0 Then Throw New InvalidOperationException("Por favor, escolha a operação.")
    End Sub

    ''' <summary>
    ''' Refuses an operation the current employee may not use: an employee with operations released
    ''' to him (View_Funcionarios_Operacoes_Saida / _Entrada, by the movement's kind) uses only those.
    ''' </summary>
    Public Sub Verificar_Operacao_Liberada_Funcionario(Ordem_Operacao As Integer)
        If Ordem_Operacao = 0 OrElse Ambiente.Usuario_Atual.Instancia Is Nothing Then Exit Sub
        Dim Ordem_Funcionario = CInt(Ambiente.Usuario_Atual.Instancia.Ordem)
        Dim Liberadas As List(Of Integer)
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            If Entrada_Saida_Enum = Tipos_Operacao.Entrada Then
                Liberadas = Contexto.Set(Of View_Funcionarios_Operacoes_Entrada)().Where(Function(O) O.Ordem_Funcionario = Ordem_Funcionario).Select(Function(O) O.Ordem_Operacao).ToList()
            Else
                Liberadas = Contexto.Set(Of View_Funcionarios_Operacoes_Saida)().Where(Function(O) O.Ordem_Funcionario = Ordem_Funcionario).Select(Function(O) O.Ordem_Operacao).ToList()
            End If
        End Using
        If Not Operacao_Liberada(Liberadas, Ordem_Operacao) Then
            Throw New Campo_Incorreto("Operação", "O funcionário '" & CStr(Ambiente.Usuario_Atual.Instancia.Apelido) & "' não tem permissão para utilizar esta operação de " & Entrada_Saida_Minusculo & ".")
        End If
    End Sub

    ''' <summary>Whether the operation is among those released (none released: every operation is).</summary>
    Public Shared Function Operacao_Liberada(Liberadas As ICollection(Of Integer), Ordem_Operacao As Integer) As Boolean
        Return Liberadas.Count = 0 OrElse Liberadas.Contains(Ordem_Operacao)
    End Function

    ''' <summary>Writes only the fiscal observations of a written movement.</summary>
    Public Sub Gravar_Observacoes_Fiscais()
        If Linha Is Nothing OrElse Linha.Ordem = 0 Then Exit Sub
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Dim Ordem = Linha.Ordem
            Dim Gravado = Contexto.Set(Of Movimento)().FirstOrDefault(Function(M) M.Ordem = Ordem)
            If Gravado Is Nothing Then Exit Sub
            Gravado.Observacao_Fiscal = Linha.Observacao_Fiscal
            Gravado.Observacao_Fiscal_Alterado = Linha.Observacao_Fiscal_Alterado
            Contexto.SaveChanges()
        End Using
    End Sub
#End Region

#Region "Linha"
    ''' <summary>A new movement of the current branch, dated today, with no items, fiscal documents, settlement or delivery.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        If Ambiente.Filial_Atual.Instancia IsNot Nothing Then Linha.Ordem_Filial = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
        Linha.Data = Date.Today
        _Controlador_DAV = Nothing
        If _Controlador_Documentos_Fiscais IsNot Nothing Then
            _Controlador_Documentos_Fiscais.Linha = New Movimento_Documentos_Fiscais
            _Controlador_Documentos_Fiscais.Inicia_Lista_Nao_Editavel(Of Movimento_Documentos_Fiscais)()
            _Controlador_Documentos_Fiscais.Nota_Consumidor = Nothing
        End If
        If _Controlador_Formas_Recebimento_Pagamento IsNot Nothing Then _Controlador_Formas_Recebimento_Pagamento.Nova_Linha()
        If _Controlador_Movimento_Entrega IsNot Nothing Then _Controlador_Movimento_Entrega.Pesquisar(0)
        ' The new movement's note asks its own exit date.
        Limpar_Hora_Saida_NFe()
        Linha.Entrada_Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Entrada_Saida_Enum))
        If _Controlador_Operacoes IsNot Nothing AndAlso _Controlador_Operacoes.Linha IsNot Nothing Then Linha.Tipo_Operacao = _Controlador_Operacoes.Linha.Tipo
        Controlador_Itens.Controlador_Movimento = Me
        Controlador_Itens.Inicia_Lista_Editavel()
        Ler_Vendedores_Comissionado()
        Movimento_Alterado = False
    End Sub

    ''' <summary>
    ''' The movement's sellers are those its row holds and its commissioned the first one its items name, each read by its
    ''' key; one it has none of (nor a customer) is an empty row (as the removal of the second seller leaves it), from which
    ''' the screens and the item header start each next item.
    ''' </summary>
    Protected Sub Ler_Vendedores_Comissionado()
        If Linha.Ordem_Cli_For = 0 Then Controlador_Cli_For.Nova_Linha()
        If Linha.Ordem_Vendedor1 = 0 OrElse Not Controlador_Vendedor_1.Acha1(Linha.Ordem_Vendedor1) Then Controlador_Vendedor_1.Nova_Linha()
        If Linha.Ordem_Vendedor2 = 0 OrElse Not Controlador_Vendedor_2.Acha1(Linha.Ordem_Vendedor2) Then Controlador_Vendedor_2.Nova_Linha()
        Dim Ordem_Comissionado = Controlador_Itens.Lista_Sem_Excluidos.Select(Function(I) I.Linha_Banco_Dados.Ordem_Comissionado).FirstOrDefault(Function(C) C <> 0)
        If Ordem_Comissionado = 0 OrElse Not Controlador_Comissionado.Acha1_Movimento_Ordem(Ordem_Comissionado) Then Controlador_Comissionado.Nova_Linha()
    End Sub

    ''' <summary>The movement's next item starts as on a new movement, from its price table, sellers and commissioned (Prepara_Tela).</summary>
    Protected Sub Iniciar_Proximo_Item()
        Controlador_Itens.Nova_Linha()
        Padroes_Proximo_Item()
    End Sub

    ''' <summary>The item being entered (one of the list keeps its own) and the next take the movement's price table, sellers and commissioned.</summary>
    Private Sub Padroes_Proximo_Item()
        Controlador_Itens.Inicializa_Padroes_Linha(Linha.Ordem_Tabela_Preco, Controlador_Vendedor_1.Linha.Ordem, Controlador_Vendedor_2.Linha.Ordem, Controlador_Comissionado.Linha.Ordem,
                                                   Controlador_Vendedor_1.Linha.Codigo, Controlador_Vendedor_1.Linha.Nome, Controlador_Vendedor_2.Linha.Codigo, Controlador_Vendedor_2.Linha.Nome,
                                                   Controlador_Comissionado.Linha.Codigo, Controlador_Comissionado.Linha.Nome)
    End Sub

    ''' <summary>The note's exit date is asked again (Chama_Tela_Data_Saida).</summary>
    Private Sub Limpar_Hora_Saida_NFe()
        If _Controlador_Movimento_NFe Is Nothing Then Exit Sub
        With _Controlador_Movimento_NFe.Dados_Hora_Saida_NFe
            .Preenchido = False
            .Data_Saida_Sem_Hora = Nothing
            .Hora_Saida = ""
        End With
    End Sub

    ''' <summary>
    ''' Reads the movement with its items and fiscal documents, its operation and its customer or supplier (Controlador_Cli_For);
    ''' a settlement already held takes the movement's own (Controlador_Formas_Recebimento_Pagamento.Acha1), and a consumer
    ''' note the screen holds the movement's own (Inicializa_Nota_Consumidor).
    ''' </summary>
    Public Overrides Function Acha1(Ordem As Long, Optional Incluir As String() = Nothing, Optional Novo_Contexto As Boolean = False) As Boolean
        ' A new movement read again by its key, 0 (the XML import's tax screen does so), stays as it is, with a next item.
        If Ordem = 0 AndAlso Linha_Nova Then Iniciar_Proximo_Item() : Return False
        Dim Ordem_Lida = If(Linha Is Nothing, 0, Linha.Ordem)
        If Not MyBase.Acha1(Ordem, Incluir, Novo_Contexto) Then Return False
        _Controlador_DAV = Nothing
        ' The movement read asks its own exit date too, not the one the movement before was sent with.
        Limpar_Hora_Saida_NFe()
        If _Controlador_Formas_Recebimento_Pagamento IsNot Nothing Then _Controlador_Formas_Recebimento_Pagamento.Acha1(Linha.Ordem)
        Controlador_Itens.Controlador_Movimento = Me
        Controlador_Itens.Pesquisar()
        Controlador_Documentos_Fiscais.Pesquisar(Linha.Ordem)
        If Controlador_Documentos_Fiscais.Nota_Consumidor IsNot Nothing Then Controlador_Documentos_Fiscais.Inicializa_Nota_Consumidor()
        If _Controlador_Movimento_Entrega IsNot Nothing Then _Controlador_Movimento_Entrega.Pesquisar(Linha.Ordem)
        RaiseEvent Controlador_Itens_Pesquisa_Concluida()
        ' The row keeps who held the movement when it was read (the screen decides by it); the
        ' current employee takes it now when it was free, or waits in its queue.
        Controlador_Checkout.Tomar_Movimento(Linha.Ordem)
        Ler_Operacao_Pesquisa()
        Ler_Cli_For_Do_Movimento()
        ' Read again (an import does so), the movement keeps the sellers and commissioned chosen.
        If Linha.Ordem <> Ordem_Lida Then Ler_Vendedores_Comissionado()
        Iniciar_Proximo_Item()
        Guardar_Linha_Original()
        If Linha.Ordem_Filial <> 0 AndAlso Controlador_Operacoes IsNot Nothing Then RaiseEvent Concluiu_Acha1_Operacao()
        Movimento_Alterado = False
        Return True
    End Function

    ''' <summary>
    ''' Reads the movement by its key, or by its number (Sequencia) in the current branch with
    ''' Usar_Sequencia, with its items.
    ''' </summary>
    Public Overloads Function Acha1(Valor As Long, Novo_Contexto As Boolean, Usar_Sequencia As Boolean) As Boolean
        If Not Usar_Sequencia Then Return Acha1(Valor, CType(Nothing, String()), Novo_Contexto)
        Dim Sequencia = CInt(Valor)
        Dim Ordem_Filial = If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem))
        Dim Ordem As Integer
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Ordem = Contexto.Set(Of Movimento)().Where(Function(M) M.Sequencia = Sequencia AndAlso (Ordem_Filial = 0 OrElse M.Ordem_Filial = Ordem_Filial)).
                        Select(Function(M) M.Ordem).FirstOrDefault()
        End Using
        Return Ordem <> 0 AndAlso Acha1(CLng(Ordem), CType(Nothing, String()), Novo_Contexto)
    End Function


    ''' <summary>
    ''' Checks the items, totals them into the movement and writes the movement with its items.
    ''' Gravacao_Concluida tells the screen the result (Nothing, or the error).
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        Try
            Dim Erros = Controlador_Itens.Validar_Itens()
            If Erros.Count > 0 Then Throw Erros.Values.First
            ' The sellers the screen took by default (the settings' or the customer's), held by their controllers only, are the movement's.
            If Linha.Ordem_Vendedor1 = 0 Then Linha.Ordem_Vendedor1 = If(_Controlador_Vendedor_1?.Linha?.Ordem, 0)
            If Linha.Ordem_Vendedor2 = 0 Then Linha.Ordem_Vendedor2 = If(_Controlador_Vendedor_2?.Linha?.Ordem, 0)
            Totalizar(Linha, Controlador_Itens.Lista_Sem_Excluidos)
            If Linha_Nova Then
                If Linha.Sequencia = 0 Then Linha.Sequencia = Proxima_Sequencia(Contexto_Linha.Set(Of Movimento)(), Linha.Ordem_Filial)
                ' The movement's key is needed by its items: write it first.
                MyBase.Gravar_Linha()
            End If
            ' Every movement written carries its version (Versao_Gravacao), which the correction letter reads.
            If String.IsNullOrEmpty(Linha.Versao_Gravacao) Then Controlador_Log.Criar_Nova_Versao(1)
            Controlador_Itens.Preparar_Gravacao(Contexto_Linha, Linha.Ordem)
            ' The search row is written with the movement and its items.
            Preencher_Pesquisa()
            MyBase.Gravar_Linha()
            Gravar_Documentos_Fiscais()
            ' A delivery the panel wrote before the movement had its key becomes the movement's; a new one with a carrier (the entry's) is written with it.
            If _Controlador_Movimento_Entrega IsNot Nothing AndAlso If(_Controlador_Movimento_Entrega.Linha_Nova, _Controlador_Movimento_Entrega.Linha.Ordem_Transportadora <> 0, _Controlador_Movimento_Entrega.Linha.Ordem_Movimento = 0) Then _Controlador_Movimento_Entrega.Gravar_Linha()
            If _Controlador_DAV IsNot Nothing Then _Controlador_DAV.Gravar(Linha.Ordem)
            Movimento_Alterado = False
            Guardar_Linha_Original()
        Catch ex As Exception
            RaiseEvent Gravacao_Concluida(ex)
            Exit Sub
        End Try
        RaiseEvent Gravacao_Concluida(Nothing)
    End Sub

    ''' <summary>Writes, with the movement, the fiscal documents its screen filled: the consumer sale note.</summary>
    Protected Overridable Sub Gravar_Documentos_Fiscais()
        If _Controlador_Documentos_Fiscais IsNot Nothing Then _Controlador_Documentos_Fiscais.Gravar_Nota_Consumidor(Linha.Ordem)
    End Sub

    ''' <summary>
    ''' Deletes the movement with what its save wrote for it, in one save: its items with their lots and serial numbers
    ''' (a serial number it moved is marked back, Controlador_Itens.Preparar_Gravacao) and its search row
    ''' (View_Movimento_Pesquisa), which the movement searches list; a delivery (kind EVF) gives its sale back what it had
    ''' delivered (Classe_Movimento_Prod_Serv_VEF.Desfazer_Entrega).
    ''' </summary>
    Public Overrides Sub Apagar_Linha()
        If Linha IsNot Nothing AndAlso Not Linha_Nova Then
            If Linha.Tipo_Operacao = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Entrega_VEF)) Then Classe_Movimento_Prod_Serv_VEF.Desfazer_Entrega(Contexto_Linha, Linha, Controlador_Itens.Lista.Select(Function(I) I.Linha_Banco_Dados))
            For Each Item In Controlador_Itens.Lista.ToList()
                Item.Linha_Banco_Dados.Linha_Excluida = True
            Next
            Controlador_Itens.Preparar_Gravacao(Contexto_Linha, Linha.Ordem)
            Dim Pesquisas = Contexto_Linha.Set(Of View_Movimento_Pesquisa)()
            Dim Pesquisa = Pesquisas.Find(Linha.Ordem)
            If Pesquisa IsNot Nothing Then Pesquisas.Remove(Pesquisa)
        End If
        MyBase.Apagar_Linha()
        Controlador_Itens.Inicia_Lista_Editavel()
    End Sub

    ''' <summary>
    ''' Keeps the movement's search row (View_Movimento_Pesquisa, under the movement's key) as the movement was written:
    ''' its number, person, operation and kind, branch, seller, note model and effected flags, which the movement
    ''' searches, the reports and the reading of the movement (its operation, Acha1) go by. It is filled in the
    ''' movement's context and written by the movement's own save (Gravar_Linha). The person's code and name come
    ''' from the person read for the movement (Controlador_Cli_For) when it is the same one, else from the database.
    ''' </summary>
    Private Sub Preencher_Pesquisa()
        Dim Ordem = Linha.Ordem, Cli_For = Linha.Ordem_Cli_For
        Dim Pesquisas = Contexto_Linha.Set(Of View_Movimento_Pesquisa)()
        Dim Pesquisa = Pesquisas.Find(Ordem)
        If Pesquisa Is Nothing Then Pesquisa = Pesquisas.Add(New View_Movimento_Pesquisa With {.Ordem = Ordem})
        Dim Lida = If(_Controlador_Cli_For Is Nothing, Nothing, _Controlador_Cli_For.Linha)
        Dim Pessoa = If(Lida IsNot Nothing AndAlso Lida.Ordem = Cli_For, New With {Lida.Codigo, Lida.Nome},
                        Contexto_Linha.Set(Of Cli_For)().Where(Function(C) C.Ordem = Cli_For).Select(Function(C) New With {C.Codigo, C.Nome}).FirstOrDefault())
        Dim Operacao = If(_Controlador_Operacoes Is Nothing, Nothing, _Controlador_Operacoes.Linha)
        With Pesquisa
            .Ordem_Movimento = Ordem : .Sequencia = Linha.Sequencia : .Numero = CStr(Linha.Sequencia) : .Data = Linha.Data
            .Ordem_Cli_For = Cli_For : .Codigo = Pessoa?.Codigo : .Nome = Pessoa?.Nome
            If Operacao IsNot Nothing AndAlso Operacao.Ordem <> 0 Then .Ordem_Operacao = Operacao.Ordem
            .Tipo = If(Operacao IsNot Nothing AndAlso Operacao.Ordem <> 0, Operacao.Tipo, Linha.Tipo_Operacao)
            .Tipo_Operacao = Linha.Tipo_Operacao : .Entrada_Saida = Linha.Entrada_Saida : .Ordem_Filial = Linha.Ordem_Filial
            .Ordem_Vendedor1 = Linha.Ordem_Vendedor1 : .Modelo_Nota = Linha.Modelo_Nota
            .Estoque_Efetivado = Linha.Efetivado_Estoque.GetValueOrDefault() : .Financeiro_Efetivado = Linha.Efetivado_Financeiro
            .Desefetivado = Linha.Desefetivado_Estoque OrElse Linha.Desefetivado_Financeiro
        End With
    End Sub

    ''' <summary>The operation of the movement read (kept on its search row, Preencher_Pesquisa) is read back, its kind as the movement keeps it.</summary>
    Private Sub Ler_Operacao_Pesquisa()
        Dim Ordem = Linha.Ordem
        Dim Ordem_Operacao = Contexto_Linha.Set(Of View_Movimento_Pesquisa)().Where(Function(V) V.Ordem = Ordem).Select(Function(V) V.Ordem_Operacao).FirstOrDefault()
        If Ordem_Operacao = 0 OrElse (Controlador_Operacoes.Linha IsNot Nothing AndAlso Controlador_Operacoes.Linha.Ordem = Ordem_Operacao) Then Exit Sub
        Dim Tipo = Linha.Tipo_Operacao
        Controlador_Operacoes.Acha1_Movimento_Ordem(Ordem_Operacao)
        Linha.Tipo_Operacao = Tipo
    End Sub

    ''' <summary>
    ''' The number (Sequencia) of a new movement of the branch: the branch's highest number, plus one. Queryable.Max is
    ''' named so that the server gives the highest number (the extension form binds to the in-memory Max).
    ''' </summary>
    Public Shared Function Proxima_Sequencia(Movimentos As IQueryable(Of Movimento), Ordem_Filial As Integer) As Integer
        Return If(Queryable.Max(Movimentos.Where(Function(M) M.Ordem_Filial = Ordem_Filial), Function(M) CType(M.Sequencia, Integer?)), 0) + 1
    End Function

    ''' <summary>
    ''' Totals the items into the movement: products and services apart, without and with the
    ''' items' discounts; the movement's general discount and surcharge, freight and accessory
    ''' expenses then make the final price.
    ''' </summary>
    Public Shared Sub Totalizar(Movimento As Movimento, Itens As IEnumerable(Of Movimento_Item))
        Dim Servico = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Servico))
        Dim Produtos = Itens.Where(Function(I) I.Linha_Banco_Dados.Tipo <> Servico).ToList
        Dim Servicos = Itens.Where(Function(I) I.Linha_Banco_Dados.Tipo = Servico).ToList

        With Movimento
            .Preco_Total_Prod_Sem_Desconto_Somado = Produtos.Sum(Function(I) I.Preco_Total_Sem_Desconto)
            .Preco_Total_Serv_Sem_Desconto_Somado = Servicos.Sum(Function(I) I.Preco_Total_Sem_Desconto)
            .Preco_Total_Prod = Produtos.Sum(Function(I) I.Preco_Total_Com_Desconto)
            .Preco_Total_Serv = Servicos.Sum(Function(I) I.Preco_Total_Com_Desconto)
            .Preco_Total_Sem_Desconto_Somado = .Preco_Total_Prod_Sem_Desconto_Somado + .Preco_Total_Serv_Sem_Desconto_Somado
            .Preco_Total_Com_Desconto_Somado = .Preco_Total_Prod + .Preco_Total_Serv
            .Desconto_Valor_Somado = .Preco_Total_Sem_Desconto_Somado - .Preco_Total_Com_Desconto_Somado
            .Preco_Final_Somado = .Preco_Total_Com_Desconto_Somado -
                                  .Desconto_Total_Prod - .Desconto_Total_Serv - .Desconto_Total_Geral +
                                  .Acrescimo_Total_Prod + .Acrescimo_Total_Serv + .Acrescimo_Total_Geral +
                                  .Frete_Valor_Somado + .Despesa_Acessoria
            If .Preco_Final_Somado < 0 Then Throw New Campo_Incorreto("Desconto", "O desconto é maior que o valor da movimentação.")
        End With
    End Sub

    Protected Sub Avisar_Erro_Serie(ex As Exception)
        RaiseEvent Serie_Linha_Ocorreu_Erro(ex)
    End Sub

    Protected Sub Avisar_Erro_Lote(ex As Exception)
        RaiseEvent Lote_Linha_Ocorreu_Erro(ex)
    End Sub

    ''' <summary>Tells the screen the movement's operation changed (Concluiu_Acha1_Operacao, Exibir_Detalhe_Operacao_Mudou).</summary>
    Protected Sub Avisar_Operacao_Trocada()
        RaiseEvent Concluiu_Acha1_Operacao()
        RaiseEvent Exibir_Detalhe_Operacao_Mudou()
    End Sub

    Protected Sub Avisar_Configuracoes_Carregadas()
        RaiseEvent Configuracoes_Carregadas()
    End Sub

    ''' <summary>
    ''' Asks the screen to confirm undoing an effected movement; True when it may go on.
    ''' </summary>
    Protected Function Confirmar_Desefetivar(Optional Mensagem_Complementar As String = "") As Boolean
        Dim Argumento As New Confirmar_DesefetivacaoEventArgs With {.Mensagem_Complementar = Mensagem_Complementar}
        RaiseEvent Confirmar_Desefetivacao(Argumento)
        Return Not Argumento.Cancelar
    End Function
#End Region

#Region "Itens e modelo da nota"

    ''' <summary>
    ''' Adds the item being entered (Controlador_Itens.Linha) to the movement's items, checked first
    ''' when Validar, with its CFOP (Configura_CFOP_Item); an effected movement takes no more items.
    ''' A movement with freight or expenses shares them again (Configurar_Impostos_Itens). The totals are worked out again.
    ''' </summary>
    Public Overridable Sub Adiciona_Prod_Serv(Validar As Boolean)
        Verifica_Movimento_Nao_Efetivado()
        If Validar Then Controlador_Itens.Validar_Item(Controlador_Itens.Linha, True)
        Lancar_Serie_Lote_Linha(Controlador_Itens.Linha)
        Configura_CFOP_Item(Controlador_Itens.Linha)
        Controlador_Itens.Lista_Adiciona_Linha(Controlador_Itens.Linha)
        If Linha.Frete_Valor_Somado <> 0 OrElse Linha.Frete_Valor_Separado_Somado <> 0 OrElse Linha.Despesa_Acessoria <> 0 Then Controlador_Itens.Configurar_Impostos_Itens()
        Movimento_Alterado = True
        Calcula_Campos_Totalizadores(Nothing)
    End Sub

    ''' <summary>
    ''' With the serial numbers or lots entered on the product line (PRODUTO_SERIE_UM_POR_LINHA, PRODUTO_LOTE_UM_POR_LINHA),
    ''' the one typed on the item's line becomes the item's, found among the product's as the serial panel finds one: an
    ''' exit takes one the product has (a serial number available), an entry brings in a new serial number. A refusal is
    ''' told to the screen, which marks the box (Serie_Linha_Ocorreu_Erro, Lote_Linha_Ocorreu_Erro), and thrown on. An exit
    ''' item keeps it as its Serie or Lote, which the transfer's and the service order's item grids show.
    ''' </summary>
    Private Sub Lancar_Serie_Lote_Linha(Item As Movimento_Item)
        Dim Entrada = Entrada_Saida_Enum = Tipos_Operacao.Entrada
        Dim Produto = Item.Linha_Banco_Dados.Ordem_Prod_Serv.GetValueOrDefault()
        Dim Serie = Item.Controlador_Movimento_Item_Serie.Linha
        If Serie IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Serie.Serie) AndAlso Configuracoes_Movimento.PRODUTO_SERIE_UM_POR_LINHA Then
            Try
                If Not Item.Controlador_Movimento_Item_Serie.Localiza(Serie.Serie, Entrada) Then Throw New Campo_Obrigatorio_Branco("Série", "A série " & Serie.Serie.Trim & If(Entrada, " já existe", " não está disponível") & " para este produto.")
                Serie.Ordem_Prod_Serv = Produto
                Item.Controlador_Movimento_Item_Serie.Gravar_Linha()
                If TypeOf Item Is Movimento_Item_Saida Then DirectCast(Item, Movimento_Item_Saida).Serie = Serie.Serie.Trim
            Catch ex As Exception
                Avisar_Erro_Serie(ex)
                Throw
            End Try
        End If
        Dim Lote = Item.Controlador_Movimento_Item_Lote.Linha
        If Lote IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Lote.Lote) AndAlso Configuracoes_Movimento.PRODUTO_LOTE_UM_POR_LINHA Then
            Try
                Dim Texto = Lote.Lote.Trim
                Dim Existente As Prod_Serv_Lote
                Using Contexto As New S9DbContext(S9DbContext.Conexao)
                    Existente = Contexto.Set(Of Prod_Serv_Lote)().FirstOrDefault(Function(L) L.Ordem_Prod_Serv = Produto AndAlso L.Lote = Texto)
                End Using
                If Existente Is Nothing AndAlso Not Entrada Then Throw New Campo_Obrigatorio_Branco("Lote", "O lote " & Texto & " não existe para este produto.")
                If Existente IsNot Nothing Then Lote.Ordem_Prod_Serv_Lote = Existente.Ordem : Lote.Data_Validade = Existente.Data_Validade : Lote.Quantidade_Disponivel = Existente.Quantidade
                Lote.Ordem_Prod_Serv = Produto
                Lote.Quantidade_Itens = Item.Quantidade
                Item.Controlador_Movimento_Item_Lote.Gravar_Linha()
                If TypeOf Item Is Movimento_Item_Saida Then DirectCast(Item, Movimento_Item_Saida).Lote = Texto
            Catch ex As Exception
                Avisar_Erro_Lote(ex)
                Throw
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Ends the editing of an item already in the list (Controlador_Itens.Linha), checked first when
    ''' Validar; the products' ICMS bases and values (Configurar_Impostos_Itens) and the totals are worked out again.
    ''' </summary>
    Public Sub Edita_Prod_Serv(Validar As Boolean)
        Verifica_Movimento_Nao_Efetivado()
        If Validar Then Controlador_Itens.Validar_Item(Controlador_Itens.Linha, True)
        Controlador_Itens.Linha.Editando = False
        Movimento_Alterado = True
        Controlador_Itens.Configurar_Impostos_Itens()
        Calcula_Campos_Totalizadores(Nothing)
    End Sub

    ''' <summary>Adds the item given (it becomes the item being entered), checked first.</summary>
    Public Function Adiciona_Prod_Serv(Item As Movimento_Item) As Task
        Controlador_Itens.Linha = Item
        Adiciona_Prod_Serv(True)
        Return Task.CompletedTask
    End Function

    ''' <summary>Ends the editing of the item given (an item of the list), checked first.</summary>
    Public Sub Edita_Prod_Serv(Item As Movimento_Item)
        Controlador_Itens.Linha = Item
        Edita_Prod_Serv(True)
    End Sub

    ''' <summary>
    ''' An item of a product with no CFOP yet takes the taxes of its product's tax class for the movement's operation and
    ''' the state of the movement's addressee (Ordem_Cli_For, read when the controller holds another; Configura_Classe_Imposto;
    ''' the branch's state when the movement has no addressee), kept by its key as
    ''' the saves keep it, or the operation's own CFOP where the product has no class for them. A CFOP the item was given
    ''' (the XML import, its tax check, a copy to all) stays.
    ''' </summary>
    Protected Sub Configura_CFOP_Item(Item As Movimento_Item)
        Dim Operacao = Controlador_Operacoes.Linha
        With Item.Linha_Banco_Dados
            If Operacao Is Nothing OrElse Operacao.Ordem = 0 OrElse .Ordem_Prod_Serv.GetValueOrDefault() = 0 OrElse .Ordem_CFOP_Prod_NF <> 0 OrElse .Ordem_CFOP_Serv_NF <> 0 OrElse
               Not String.IsNullOrEmpty(.Codigo_CFOP_Prod_NF) OrElse Not String.IsNullOrEmpty(.CFOP_NF) Then Exit Sub
            Ler_Cli_For_Do_Movimento()
            Dim Estado = If(Linha Is Nothing OrElse Linha.Ordem_Cli_For = 0, "", If(Controlador_Cli_For.Linha?.Estado, ""))
            Try
                Item.Configura_Classe_Imposto(If(Estado.Trim() = "", Classe_Movimento_NFe.UF_Filial(), Estado), Operacao)
            Catch ex As S9_Excecao.Excecoes.Movimento.Imposto_Nao_Encontrado
                .Ordem_CFOP_Prod_NF = Operacao.Ordem_CFOP_Prod_NF
                .Ordem_CFOP_Serv_NF = Operacao.Ordem_CFOP_Serv_NF
            End Try
        End With
    End Sub

    ''' <summary>Reads the movement's addressee (Ordem_Cli_For) into Controlador_Cli_For when the controller holds another.</summary>
    Private Sub Ler_Cli_For_Do_Movimento()
        If Linha IsNot Nothing AndAlso Linha.Ordem_Cli_For <> 0 AndAlso (Controlador_Cli_For.Linha Is Nothing OrElse Controlador_Cli_For.Linha.Ordem <> Linha.Ordem_Cli_For) Then
            Controlador_Cli_For.Acha1_Movimento_Ordem(Linha.Ordem_Cli_For)
        End If
    End Sub

    Private Sub Verifica_Movimento_Nao_Efetivado()
        If Linha Is Nothing Then Exit Sub
        If Linha.Efetivado_Estoque.GetValueOrDefault OrElse Linha.Efetivado_Financeiro Then
            Throw New S9_Excecao.Excecoes.Movimento.Movimentacao_Ja_Efetivada("A " & Entrada_Saida_Minusculo & " já foi efetivada; os itens não podem ser alterados.")
        End If
    End Sub

    ''' <summary>
    ''' Checks the note model chosen for the movement: a model only for an operation that issues
    ''' notes, and another model than the screen's default only when the settings let it change.
    ''' </summary>
    Public Sub Valida_Modelo_Nota()
        If Linha Is Nothing OrElse String.IsNullOrEmpty(Linha.Modelo_Nota) Then Exit Sub
        If Controlador_Operacoes.Linha IsNot Nothing AndAlso Controlador_Operacoes.Linha.Ordem <> 0 AndAlso Not Controlador_Operacoes.Linha.Permite_Nota Then
            Throw New Campo_Incorreto("Modelo_Nota", "A operação do movimento não emite nota; o modelo da nota não pode ser informado.")
        End If
        If Not Configuracoes_Movimento.ALTERAR_MODELO_NOTA_PADRAO AndAlso Not String.IsNullOrEmpty(Configuracoes_Movimento.MODELO_NOTA_PADRAO) AndAlso
           Linha.Modelo_Nota <> Configuracoes_Movimento.MODELO_NOTA_PADRAO Then
            Throw New Campo_Incorreto("Modelo_Nota", "A tela não está configurada para alterar o modelo de nota padrão.")
        End If
    End Sub

    ''' <summary>Whether a customer's overdue accounts are looked up when typed (shown or refusing sales, by the settings).</summary>
    Public ReadOnly Property Pesquisar_Contas_Atrasadas_Cli_For As Boolean
        Get
            With Configuracoes_Movimento
                Return .DIGITAR_CLIENTE_EXIBIR_CONTAS_ATRASO OrElse .NAO_VENDER_AVISTA_PRAZO_CLIENTE_CONTAS_ATRASO OrElse
                       .NAO_VENDER_CARTAO_CLIENTE_CONTAS_ATRASO OrElse .NAO_VENDER_PRAZO_CLIENTE_CONTAS_ATRASO
            End With
        End Get
    End Property

    ''' <summary>Whether the item's price table may be changed: the settings let the default table change and the person has no table of his own.</summary>
    Public ReadOnly Property Habilita_Tabela_Preco As Boolean
        Get
            Return Configuracoes_Movimento.ALTERAR_TABELA_PADRAO AndAlso
                   (Controlador_Cli_For.Linha Is Nothing OrElse Controlador_Cli_For.Linha.Ordem_Tabelas_Preco = 0)
        End Get
    End Property

    ''' <summary>Whether the customer's credit limit is checked on this screen (VERIFICA_LIMITE_CREDITO of its settings).</summary>
    Public ReadOnly Property Verifica_Limite_Credito As Boolean
        Get
            Return Configuracoes_Movimento.VERIFICA_LIMITE_CREDITO
        End Get
    End Property

    ''' <summary>Days after the due date before an account counts as overdue (PRAZO_DIAS_APOS_VENCIMENTO_CONSIDERAR_ATRASO).</summary>
    Public ReadOnly Property Prazo_Dias_Considerar_Atraso_Contas As Integer
        Get
            Return Configuracoes_Movimento.PRAZO_DIAS_APOS_VENCIMENTO_CONSIDERAR_ATRASO
        End Get
    End Property

#End Region

#Region "Troca de cliente e operação"
    ''' <summary>Set by the screen once the movement's operation was changed (Troca_Operacao).</summary>
    Public Property Trocou_Operacao As Boolean

    ''' <summary>
    ''' Changes the movement's operation to the one given. The employee must be allowed to use it
    ''' and every item must still pass its validation under it; otherwise the previous operation
    ''' stays and Troca_Operacao_Falhou lists the items refused and why.
    ''' </summary>
    Public Sub Troca_Operacao(Operacao As Operacoes)
        Troca_Operacao(Operacao.Ordem, Operacao.Nome)
    End Sub

    ''' <summary>The operation read into Controlador_Operacoes gives the movement its kind (Linha.Tipo_Operacao).</summary>
    Private Sub Controlador_Operacoes_Alterado(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Handles _Controlador_Operacoes.PropertyChanged
        If e.PropertyName = "Linha" AndAlso Linha IsNot Nothing AndAlso _Controlador_Operacoes.Linha IsNot Nothing Then Linha.Tipo_Operacao = _Controlador_Operacoes.Linha.Tipo
    End Sub

    Private Sub Troca_Operacao(Ordem_Operacao As Integer, Nome_Operacao As String)
        Verificar_Operacao_Liberada_Funcionario(Ordem_Operacao)
        Dim Anterior = Controlador_Operacoes.Linha
        If Not Controlador_Operacoes.Acha1_Movimento_Ordem(Ordem_Operacao) Then
            Controlador_Operacoes.Linha = Anterior
            Throw New S9_Excecao.Excecoes.Movimento.Troca_Operacao_Falhou(New List(Of Erro_Troca_Operacao), "A operação '" & Nome_Operacao & "' não é uma operação de " & Entrada_Saida_Minusculo & ".")
        End If
        Dim Erros = Controlador_Itens.Validar_Itens()
        If Erros.Count > 0 Then
            Controlador_Operacoes.Linha = Anterior
            Throw New S9_Excecao.Excecoes.Movimento.Troca_Operacao_Falhou(Erros_Troca_Operacao(Erros))
        End If
        Movimento_Alterado = True
        Avisar_Operacao_Trocada()
    End Sub

    ''' <summary>The items an operation swap refused, each with the message of its validation.</summary>
    Public Shared Function Erros_Troca_Operacao(Erros As IDictionary(Of Movimento_Item, Exception)) As List(Of Erro_Troca_Operacao)
        Return Erros.Select(Function(E) New Erro_Troca_Operacao With {.Item = E.Key, .Mensagem = E.Value.Message}).ToList()
    End Function

    ''' <summary>
    ''' Makes the customer (or supplier) given the movement's one. Its default operation of the
    ''' movement's direction replaces the current one when the settings demand it
    ''' (Exige_Operacao_Padrao: without one the change is refused) or let it
    ''' (Alterar_Operacao_Padrao). Concluiu_Acha1_Cli_For tells the screen.
    ''' </summary>
    Public Sub Troca_Cli_For(Cli_For As View_Cli_For_Movimento, Ordem_Operacao_Padrao_Saida As Integer, Ordem_Operacao_Padrao_Entrada As Integer,
                             Exige_Operacao_Padrao As Boolean, Alterar_Operacao_Padrao As Boolean)
        Dim Ordem_Padrao = Operacao_Padrao_Cli_For(Entrada_Saida_Enum, Ordem_Operacao_Padrao_Saida, Ordem_Operacao_Padrao_Entrada)
        If Exige_Operacao_Padrao AndAlso Ordem_Padrao = 0 Then
            Throw New Campo_Incorreto("Cli_For", "O " & Titulo_Cli_For.ToLower & " '" & Cli_For.Nome & "' não tem operação padrão de " & Entrada_Saida_Minusculo & " e esta tela a exige.")
        End If
        If Not Controlador_Cli_For.Acha1_Movimento_Ordem(Cli_For.Ordem) Then
            Throw New Campo_Incorreto("Cli_For", Titulo_Cli_For & " '" & Cli_For.Nome & "' não encontrado.")
        End If
        Dim Ordem_Atual = If(Controlador_Operacoes.Linha Is Nothing, 0, Controlador_Operacoes.Linha.Ordem)
        If Ordem_Padrao <> 0 AndAlso Ordem_Padrao <> Ordem_Atual AndAlso (Exige_Operacao_Padrao OrElse Alterar_Operacao_Padrao) Then
            Troca_Operacao(Ordem_Padrao, "padrão do " & Titulo_Cli_For.ToLower)
        End If
        Linha.Ordem_Cli_For = Cli_For.Ordem
        Movimento_Alterado = True
        RaiseEvent Concluiu_Acha1_Cli_For()
    End Sub

    ''' <summary>The person's default operation for a movement of the direction given (0: none).</summary>
    Public Shared Function Operacao_Padrao_Cli_For(Entrada_Saida As Tipos_Operacao, Ordem_Operacao_Padrao_Saida As Integer, Ordem_Operacao_Padrao_Entrada As Integer) As Integer
        Return If(Entrada_Saida = Tipos_Operacao.Entrada, Ordem_Operacao_Padrao_Entrada, Ordem_Operacao_Padrao_Saida)
    End Function
#End Region

#Region "Nomes e mensagens"
    ''' <summary>The screen that, during a card payment (TEF), issues the movement's fiscal document and prints the card receipt.</summary>
    Public Property TEF_Envio_Nota As ITEF_Envio_Nota

    ''' <summary>The name of the movement's note model (Linha.Modelo_Nota), as the logs write it.</summary>
    Public ReadOnly Property Nome_Modelo_Nota As String
        Get
            Return Nome_Modelo(If(Linha Is Nothing, "", Linha.Modelo_Nota))
        End Get
    End Property

    ''' <summary>The name of a note model code (55 NF-e, 65 NFC-e, 59 SAT CF-e; another code as it is).</summary>
    Public Shared Function Nome_Modelo(Modelo_Nota As String) As String
        Select Case If(Modelo_Nota, "").Trim()
            Case "" : Return "Sem nota"
            Case "55" : Return "NF-e (modelo 55)"
            Case "65" : Return "NFC-e (modelo 65)"
            Case "59" : Return "CF-e SAT (modelo 59)"
            Case Else : Return "Modelo " & Modelo_Nota.Trim()
        End Select
    End Function

    ''' <summary>The name of the movement's buyer presence indicator (Linha.Indicador_Presencial), as the logs write it.</summary>
    Public ReadOnly Property Nome_Indicador_Presencial As String
        Get
            Return Nome_Indicador(If(Linha Is Nothing, "", Linha.Indicador_Presencial))
        End Get
    End Property

    ''' <summary>The name of a buyer presence indicator code of the NF-e (indPres).</summary>
    Public Shared Function Nome_Indicador(Indicador_Presencial As String) As String
        Select Case If(Indicador_Presencial, "").Trim()
            Case "", "0" : Return "Não se aplica"
            Case "1" : Return "Operação presencial"
            Case "2" : Return "Operação não presencial, pela internet"
            Case "3" : Return "Operação não presencial, teleatendimento"
            Case "4" : Return "NFC-e em operação com entrega a domicílio"
            Case "5" : Return "Operação presencial, fora do estabelecimento"
            Case Else : Return "Operação não presencial, outros"
        End Select
    End Function

    ''' <summary>The name of the movement's price table (Linha.Ordem_Tabela_Preco; "" when none).</summary>
    Public ReadOnly Property Nome_Tabela_Preco As String
        Get
            If Linha Is Nothing OrElse Linha.Ordem_Tabela_Preco = 0 Then Return ""
            Dim Ordem = Linha.Ordem_Tabela_Preco
            Using Contexto As New S9DbContext(S9DbContext.Conexao)
                Return If(Contexto.Set(Of Tabelas_Preco)().Where(Function(T) T.Ordem = Ordem).Select(Function(T) T.Nome).FirstOrDefault(), "")
            End Using
        End Get
    End Property

    ''' <summary>
    ''' The message the current branch keeps for the customer's city, or else for his state, for the
    ''' kind of display given (table Mensagem_Cidade_Estado); "" when there is none.
    ''' </summary>
    Public Function Pesquisar_Mensagem_Cidade_Estado(Tipo_Exibicao As Mensagens_Cidade_Estado_Tipo_Exibicao) As String
        If Controlador_Cli_For.Linha Is Nothing OrElse Controlador_Cli_For.Linha.Ordem_Cidade = 0 Then Return ""
        Dim Ordem_Cidade = Controlador_Cli_For.Linha.Ordem_Cidade
        Dim Ordem_Filial = If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem))
        Dim Exibicao = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipo_Exibicao))
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Dim Cidade = Contexto.Set(Of Cidades)().FirstOrDefault(Function(C) C.Ordem = Ordem_Cidade)
            If Cidade Is Nothing Then Return ""
            Dim Mensagens = Contexto.Set(Of Mensagem_Cidade_Estado)().Where(Function(M) M.Ordem_Filial = Ordem_Filial AndAlso M.Tipo_Exibicao = Exibicao AndAlso M.Estado = Cidade.UF).ToList()
            Return Mensagem_Da_Cidade(Mensagens, Cidade.Cidade)
        End Using
    End Function

    ''' <summary>Among the messages of a state, the one of the city (Tipo C) or else the state's own (Tipo E); "" when none.</summary>
    Public Shared Function Mensagem_Da_Cidade(Mensagens As IEnumerable(Of Mensagem_Cidade_Estado), Cidade As String) As String
        Dim Da_Cidade = Mensagens.FirstOrDefault(Function(M) M.Tipo = "C" AndAlso String.Equals(If(M.Cidade, "").Trim(), If(Cidade, "").Trim(), StringComparison.OrdinalIgnoreCase))
        If Da_Cidade IsNot Nothing Then Return If(Da_Cidade.Mensagem, "")
        Dim Do_Estado = Mensagens.FirstOrDefault(Function(M) M.Tipo = "E")
        Return If(Do_Estado Is Nothing, "", If(Do_Estado.Mensagem, ""))
    End Function
#End Region

#Region "Pessoa, operação padrão e casas decimais"
    ''' <summary>The person of the movement (its customer or supplier): the same controller as Controlador_Cli_For.</summary>
    Public ReadOnly Property Controlador_Pessoas As Classe_Cli_For_Movimento
        Get
            Return Controlador_Cli_For
        End Get
    End Property

    ''' <summary>
    ''' For a screen that demands the customer's (supplier's) default operation: refuses a movement
    ''' whose person has no default operation of its direction, or whose operation is another one.
    ''' </summary>
    Public Sub Verifica_Operacao_Padrao_Cli_For()
        If Controlador_Cli_For.Linha Is Nothing OrElse Controlador_Cli_For.Linha.Ordem = 0 Then Exit Sub
        Dim Ordem_Padrao = Operacao_Padrao_Cli_For(Entrada_Saida_Enum, Controlador_Cli_For.Linha.Ordem_Operacao_Padrao_Saida, Controlador_Cli_For.Linha.Ordem_Operacao_Padrao_Entrada)
        If Ordem_Padrao = 0 Then
            Throw New Campo_Incorreto("Operacao", "O " & Titulo_Cli_For.ToLower & " '" & Controlador_Cli_For.Linha.Nome & "' não tem operação padrão de " & Entrada_Saida_Minusculo & " e esta tela a exige.")
        End If
        If Controlador_Operacoes.Linha IsNot Nothing AndAlso Controlador_Operacoes.Linha.Ordem <> 0 AndAlso Controlador_Operacoes.Linha.Ordem <> Ordem_Padrao Then
            Throw New Campo_Incorreto("Operacao", "Esta tela exige a operação padrão do " & Titulo_Cli_For.ToLower & " '" & Controlador_Cli_For.Linha.Nome & "'.")
        End If
    End Sub

    ''' <summary>Whether an item of the movement has a unit price with more than two decimals (the SAT CF-e takes two).</summary>
    Public ReadOnly Property Verifica_Se_Existem_Itens_Mais_2Decimais As Boolean
        Get
            Return Controlador_Itens.Lista_Sem_Excluidos.Any(Function(I) Mais_De_Duas_Decimais(I.Preco_Unitario))
        End Get
    End Property

    Public Shared Function Mais_De_Duas_Decimais(Valor As Decimal) As Boolean
        Return Math.Round(Valor, 2, MidpointRounding.AwayFromZero) <> Valor
    End Function

    ''' <summary>Rounds every item's unit price to two decimals (each item recomputes its totals) and totals the movement again.</summary>
    Public Sub Alterar_Preco_Unitario_Para_Duas_Decimais()
        For Each Item In Controlador_Itens.Lista_Sem_Excluidos
            Item.Preco_Unitario = Math.Round(Item.Preco_Unitario, 2, MidpointRounding.AwayFromZero)
        Next
        Calcula_Campos_Totalizadores(Nothing)
        Movimento_Alterado = True
    End Sub
#End Region

#Region "Importar itens"
    ''' <summary>
    ''' Copies the items given (those not deleted) into the movement as new items, each validated as
    ''' one typed; an item refused stays out and is returned with the reason. A movement with no
    ''' customer (supplier) yet takes the one given (a row with its key Ordem). An item of a movement of another operation
    ''' than this one's (its search row's) takes its CFOP and taxes as one typed (Copia_Item, Outra_Operacao). On an exit,
    ''' an item whose movement moved its stock is refused when one of its serial numbers is no longer in stock, as one read
    ''' (Classe_Movimento_Item_Serie.Localiza).
    ''' </summary>
    Public Function Importar_Itens(Itens As IEnumerable(Of Movimento_Item), Cli_For As Object, Optional Manter_Estoque_Efetivado As Boolean = False) As Dictionary(Of Movimento_Item, Exception)
        If Linha.Ordem_Cli_For = 0 AndAlso Cli_For IsNot Nothing AndAlso CInt(Cli_For.Ordem) <> 0 Then Inicia_Cli_For(CInt(Cli_For.Ordem))
        Dim Erros As New Dictionary(Of Movimento_Item, Exception)
        Dim Lista = Itens.Where(Function(I) Not I.Linha_Banco_Dados.Linha_Excluida).ToList()
        Dim Mesma_Operacao = Movimentos_Da_Operacao(Lista.Select(Function(I) I.Linha_Banco_Dados.Ordem_Movimento).Distinct().ToList())
        For Each Origem In Lista
            Dim Novo = Copia_Item(Origem, Manter_Estoque_Efetivado, Mesma_Operacao IsNot Nothing AndAlso Not Mesma_Operacao.Contains(Origem.Linha_Banco_Dados.Ordem_Movimento))
            Try
                Controlador_Itens.Validar_Item(Novo)
                If Entrada_Saida_Enum = Tipos_Operacao.Saida AndAlso Origem.Linha_Banco_Dados.Estoque_Efetivado <> 0 Then
                    Dim Series = Novo.Controlador_Movimento_Item_Serie
                    Dim Fora = Series.Lista.FirstOrDefault(Function(S) Not Series.Localiza(S.Serie, False))
                    Series.Nova_Linha()
                    If Fora IsNot Nothing Then Throw New Campo_Incorreto("Serie", "A série " & Fora.Serie & " não está disponível para este produto.")
                End If
                Controlador_Itens.Lista_Adiciona_Linha(Novo)
            Catch ex As Exception
                Erros.Add(Origem, ex)
            End Try
        Next
        Calcula_Campos_Totalizadores(Nothing)
        Movimento_Alterado = True
        Return Erros
    End Function

    ''' <summary>
    ''' A new item of this movement with the product, quantities, prices and discounts of another movement's item. It
    ''' starts not effected in finance, nor in stock (its movement effects it, Efetiva_Estoque) unless Manter_Estoque_Efetivado:
    ''' then it keeps the stock effected of the item copied. Outra_Operacao: the item comes from a movement of another
    ''' operation, so it takes this movement's CFOP and taxes as one typed (Configura_CFOP_Item), not those it carries.
    ''' </summary>
    Public Function Copia_Item(Origem As Movimento_Item, Optional Manter_Estoque_Efetivado As Boolean = False, Optional Outra_Operacao As Boolean = False) As Movimento_Item
        Dim Novo = Controlador_Itens.Instanciar_Linha()
        JaltaRio_Funcoes.Objetos.Transfere_Dados(Origem.Linha_Banco_Dados, Novo.Linha_Banco_Dados, {"Ordem", "Ordem_Movimento", "Numero_Linha", "Linha_Excluida",
                                                 "NView_Movimento_Prod_Serv_Lote", "NView_Movimento_Prod_Serv_Serie"}.Concat(If(Outra_Operacao, Campos_CFOP_Impostos, {})).ToArray(), Nothing, True)
        ' The copy's lots and serial numbers are rows of its own, with the source's lots and serial numbers.
        For Each Lote In Origem.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Lote
            JaltaRio_Funcoes.Objetos.Transfere_Dados(Lote, Novo.Controlador_Movimento_Item_Lote.Linha, {"Ordem", "Ordem_Movimento", "Ordem_Movimento_Prod_Serv"}, Nothing, True)
            Novo.Controlador_Movimento_Item_Lote.Gravar_Linha()
        Next
        For Each Serie In Origem.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie
            JaltaRio_Funcoes.Objetos.Transfere_Dados(Serie, Novo.Controlador_Movimento_Item_Serie.Linha, {"Ordem", "Ordem_Movimento", "Ordem_Movimento_Prod_Serv"}, Nothing, True)
            Novo.Controlador_Movimento_Item_Serie.Gravar_Linha()
        Next
        If Not Manter_Estoque_Efetivado Then Novo.Linha_Banco_Dados.Estoque_Efetivado = 0
        Novo.Linha_Banco_Dados.Efetivado_Financeiro = False
        Novo.Controlador_Movimento_Item = Controlador_Itens
        If Outra_Operacao Then Configura_CFOP_Item(Novo)
        Return Novo
    End Function

    ''' <summary>The fields of an item its operation and addressee give it (Configura_CFOP_Item): its CFOP and taxes.</summary>
    Private Shared ReadOnly Campos_CFOP_Impostos As String() = {"Ordem_CFOP_Prod_NF", "Ordem_CFOP_Serv_NF", "Codigo_CFOP_Prod_NF", "Codigo_CFOP_Serv_NF", "Nome_CFOP_Prod_NF",
                                                                 "Nome_CFOP_Serv_NF", "CFOP_NF", "ICMS_CST_CSOSN", "ICMS_Normal_Percentual", "ICMS_Normal_Base",
                                                                 "ICMS_Normal_Valor", "IPI_CST"}

    ''' <summary>
    ''' Among the movements of the keys given, those of this movement's operation (by their search rows); Nothing when this
    ''' movement has no operation yet.
    ''' </summary>
    Private Function Movimentos_Da_Operacao(Ordens As List(Of Integer)) As List(Of Integer)
        If Controlador_Operacoes.Linha Is Nothing OrElse Controlador_Operacoes.Linha.Ordem = 0 Then Return Nothing
        Dim Operacao = Controlador_Operacoes.Linha.Ordem
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Contexto.Set(Of View_Movimento_Pesquisa)().Where(Function(V) Ordens.Contains(V.Ordem) AndAlso V.Ordem_Operacao = Operacao).Select(Function(V) V.Ordem).ToList()
        End Using
    End Function
#End Region

#Region "Lista"
    ''' <summary>Empties the result of the last search (a search screen starts a new one).</summary>
    Public Sub Limpa_Lista()
        Dim Tipo = If(Lista Is Nothing, Nothing, Lista.GetType().GetGenericArguments().FirstOrDefault())
        Inicia_Lista_Editavel(Tipo)
    End Sub
#End Region

#Region "Documentos fiscais"
    ''' <summary>Whether a fiscal coupon (ECF) was printed for the written movement and not cancelled.</summary>
    Public ReadOnly Property Linha_Tem_Cupom As Boolean
        Get
            If Linha Is Nothing OrElse Linha.Ordem = 0 Then Return False
            Controlador_Documentos_Fiscais.Pesquisar(Linha.Ordem)
            Dim Cupom = Controlador_Documentos_Fiscais.Resumo_Documento(Classe_Movimento_Documentos_Fiscais.Modelo_Cupom_Fiscal)
            Return Cupom IsNot Nothing AndAlso Not Cupom.Documento_Cancelado
        End Get
    End Property
#End Region

#Region "Selecionar"
    ''' <summary>Reads the movement of the key again from the database, with its items (the screen reloads it after a change made by another routine).</summary>
    Public Function Selecionar(Ordem As Integer) As Boolean
        Return Acha1(CLng(Ordem), CType(Nothing, String()), True)
    End Function

    ''' <summary>Reads the movement of the key again (Selecionar) for a screen that awaits it; the result says whether it was found.</summary>
    Public Function Seleciona_Linha(Ordem As Integer) As Task(Of Resultado_Acao)
        Return Task.FromResult(New Resultado_Acao(Selecionar(Ordem)))
    End Function
#End Region

#Region "Efetivar estoque"
    ''' <summary>
    ''' Effects the movement's stock, or undoes it with Desefetiva: each product item not deleted
    ''' counts in the stock or stops counting (Marcar_Estoque_Efetivado) and the movement is written;
    ''' a product's stock is what the effected items bring in less what they take out
    ''' (Classe_ProdServ_Estoque). With Necessita_Efetivacao an operation that does not move stock
    ''' effects nothing. True when done, False when the writing failed.
    ''' </summary>
    Public Function Efetiva_Estoque(Desefetiva As Boolean, Necessita_Efetivacao As Boolean) As Task(Of Boolean)
        If Linha Is Nothing Then Return Task.FromResult(False)
        If Necessita_Efetivacao AndAlso Controlador_Operacoes.Linha IsNot Nothing AndAlso Controlador_Operacoes.Linha.Ordem <> 0 AndAlso Controlador_Operacoes.Linha.Movimenta_Estoque = 0 Then Return Task.FromResult(True)
        Return Task.FromResult(Gravar_Estoque_Efetivado(Not Desefetiva) Is Nothing)
    End Function

    ''' <summary>
    ''' Writes the movement with its products counting in the stock (Efetivar) or no longer (Marcar_Estoque_Efetivado).
    ''' Returns the error the writing told (Nothing when written); then the products stay as they were.
    ''' </summary>
    Protected Function Gravar_Estoque_Efetivado(Efetivar As Boolean) As Exception
        Marcar_Estoque_Efetivado(Linha, Controlador_Itens.Lista_Produtos_Sem_Excluidos, Efetivar)
        Dim Erro = Gravar_Erro()
        If Erro IsNot Nothing Then Marcar_Estoque_Efetivado(Linha, Controlador_Itens.Lista_Produtos_Sem_Excluidos, Not Efetivar)
        Return Erro
    End Function

    ''' <summary>Makes the items count in the stock (each with its quantity) or stop counting, and marks the movement so.</summary>
    Public Shared Sub Marcar_Estoque_Efetivado(Movimento As Movimento, Itens As IEnumerable(Of Movimento_Item), Efetivar As Boolean)
        For Each Item In Itens
            Item.Linha_Banco_Dados.Estoque_Efetivado = If(Efetivar, Item.Quantidade, 0D)
        Next
        Movimento.Efetivado_Estoque = Efetivar
    End Sub
#End Region

#Region "Log"

    ''' <summary>
    ''' The text of a movement screen's log entry: the text, then (Com_Entrada_Saida) " na " and
    ''' Entrada or Saída, then (Com_Sequencia) " Seq.:15 Tipo Operação: " and the kind of
    ''' operation, or " Seq.: 0 (Não gravado)" while the movement is not saved.
    ''' </summary>
    Public Function Texto_Log(Texto As String, Com_Entrada_Saida As Boolean, Com_Sequencia As Boolean) As String
        If Com_Entrada_Saida Then Texto &= " na " & Entrada_Saida
        If Com_Sequencia Then
            If Linha IsNot Nothing AndAlso Linha.Sequencia <> 0 Then
                Texto &= " Seq.:" & Linha.Sequencia & " Tipo Operação: " & Linha.Tipo_Operacao
            Else
                Texto &= " Seq.: 0 (Não gravado)"
            End If
        End If
        Return Texto
    End Function

#End Region

#Region "Tela de movimento"

    ''' <summary>The movement's electronic note met an error (Controlador_Movimento_NFe.Erro): the screen shows it.</summary>
    Public Event NFe_Ocorreu_Erro(ex As Exception)

    ''' <summary>Tells the screen of an error in a step of the movement's note taken by a derived controller.</summary>
    Protected Sub Informar_Erro_NFe(ex As Exception)
        RaiseEvent NFe_Ocorreu_Erro(ex)
    End Sub

    ''' <summary>The note being sent has no exit date yet (Controlador_Movimento_NFe.Chama_Tela_Data_Saida): the screen asks for it.</summary>
    Public Event Chama_Tela_Data_Saida_NFe()

    ''' <summary>
    ''' Set by the consignment settlement when the movement is one it generated: only then may the
    ''' movement be written with a consignment or return operation.
    ''' </summary>
    Public Property Retorna_Se_Gerado_Pela_Consignacao As Boolean

    ''' <summary>The customer (sale) or supplier (purchase) row of the movement.</summary>
    Public ReadOnly Property Cli_For As Cli_For
        Get
            Return Controlador_Cli_For.Linha
        End Get
    End Property

    ''' <summary>Writes the movement once the exit date the note asked for was given (the screen's date dialog).</summary>
    Public Sub Continuar_Gravacao()
        Gravar_Linha()
    End Sub

    ''' <summary>
    ''' Writes the movement with its items and tells the result through Retorno instead of throwing;
    ''' with Recarregar the written movement is read again (the screen shows it as stored).
    ''' </summary>
    Public Sub Gravar(Retorno As Classe_Retorno, Recarregar As Boolean)
        Try
            Gravar()
            If Recarregar Then Selecionar(Linha.Ordem)
        Catch ex As Exception
            Retorno.Erro = ex
        End Try
    End Sub

    ''' <summary>
    ''' Reads the movement to edit: by its key with Usar_Ordem, else by its number (Sequencia) in the
    ''' current branch.
    ''' Somente_Leitura reads it without taking it from another employee (Controlador_Checkout).
    ''' A number that finds nothing leaves the movement on screen as it was, its items included; the
    ''' movement found brings its own items in place of those (Limpar_Antes).
    ''' </summary>
    Public Function Editar_Ordem(Valor_Localizar As Object, Volta_Primeira_Aba As Boolean, Somente_Leitura As Boolean, Procura_Codigo As Object,
                                 Novo_Contexto As Boolean, Optional Limpar_Antes As Boolean = True, Optional Usar_Ordem As Boolean = False) As Task(Of Boolean)
        Dim Valor As Long
        If Valor_Localizar Is Nothing OrElse Not Long.TryParse(Valor_Localizar.ToString(), Valor) OrElse Valor = 0 Then Return Task.FromResult(False)
        Dim Achou = Acha1(Valor, Novo_Contexto, Not Usar_Ordem)
        If Not Achou Then Return Task.FromResult(False)
        If Somente_Leitura Then Controlador_Checkout.Fechou_Movimento(Linha.Ordem)
        Return Task.FromResult(True)
    End Function

    ''' <summary>
    ''' Gives the items the prices of the movement's price table (Linha.Ordem_Tabela_Preco) when
    ''' Puxa_Preco_Tabela. Refused (False) once the movement has received payment: its prices can no
    ''' longer change.
    ''' </summary>
    Public Function Atualizar_Precos_Verificando_S9Pay(Puxa_Preco_Tabela As Boolean) As Task(Of Boolean)
        If Linha Is Nothing Then Return Task.FromResult(False)
        If Linha.Total_Recebido <> 0 Then Return Task.FromResult(False)
        If Puxa_Preco_Tabela Then
            Aplicar_Tabela_Preco(Linha.Ordem_Tabela_Preco)
            Calcula_Campos_Totalizadores(Nothing)
        End If
        Return Task.FromResult(True)
    End Function

    ''' <summary>The stock effect still to be written for an item (Nothing for a service, a deleted item or one already effected).</summary>
    Public Function Estoque_Det_De_Item(Item As Movimento_Item) As Estoque_Det
        If Item Is Nothing OrElse Item.Linha_Banco_Dados.Linha_Excluida OrElse Not Item.Linha_Banco_Dados.Ordem_Prod_Serv.HasValue Then Return Nothing
        If Item.Linha_Banco_Dados.Tipo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Servico)) Then Return Nothing
        If Item.Linha_Banco_Dados.Estoque_Efetivado <> 0 Then Return Nothing
        Return New Estoque_Det(Me, Item)
    End Function

    Private _Controlador_Vendedores_Comissoes As Classe_Movimento_Vendedores_Comissoes

    ''' <summary>The sellers' commissions of the movement's items.</summary>
    Public ReadOnly Property Controlador_Vendedores_Comissoes As Classe_Movimento_Vendedores_Comissoes
        Get
            If _Controlador_Vendedores_Comissoes Is Nothing Then _Controlador_Vendedores_Comissoes = New Classe_Movimento_Vendedores_Comissoes(Me)
            Return _Controlador_Vendedores_Comissoes
        End Get
    End Property

    Private _Controlador_Seguradora_Representante As Classe_Movimento_Seguradora_Representante

    ''' <summary>The insurance company the sale is represented for (Linha.Companhia_Seguradora, its code).</summary>
    Public ReadOnly Property Controlador_Seguradora_Representante As Classe_Movimento_Seguradora_Representante
        Get
            If _Controlador_Seguradora_Representante Is Nothing Then _Controlador_Seguradora_Representante = New Classe_Movimento_Seguradora_Representante
            Return _Controlador_Seguradora_Representante
        End Get
    End Property

    Private _Controlador_Tipo_Transacao_Nfe As Classe_Movimento_Tipo_Transacao_NFe

    ''' <summary>The check of the movement's note against its operation before writing.</summary>
    Public ReadOnly Property Controlador_Tipo_Transacao_Nfe As Classe_Movimento_Tipo_Transacao_NFe
        Get
            If _Controlador_Tipo_Transacao_Nfe Is Nothing Then _Controlador_Tipo_Transacao_Nfe = New Classe_Movimento_Tipo_Transacao_NFe(Me)
            Return _Controlador_Tipo_Transacao_Nfe
        End Get
    End Property

#End Region

#Region "Desconto e acréscimo sobre os itens"

    Private _Controlador_Desconto_Itens As Classe_Movimento_Desconto_Itens

    ''' <summary>The commission kept when a discount or surcharge is spread over the movement's items.</summary>
    Public ReadOnly Property Controlador_Desconto_Itens As Classe_Movimento_Desconto_Itens
        Get
            If _Controlador_Desconto_Itens Is Nothing Then _Controlador_Desconto_Itens = New Classe_Movimento_Desconto_Itens
            Return _Controlador_Desconto_Itens
        End Get
    End Property

    ''' <summary>The spreading of the movement's new discount or surcharge over its items (Linha.Detalhe_Descontos_Sobre_Itens).</summary>
    Public ReadOnly Property Descontos_Sobre_Itens As Classe_Movimento_Descontos_Sobre_Itens
        Get
            If Linha Is Nothing Then Return Nothing
            Dim Detalhe = TryCast(Linha.Detalhe_Descontos_Sobre_Itens, Classe_Movimento_Descontos_Sobre_Itens)
            If Detalhe Is Nothing Then
                Detalhe = New Classe_Movimento_Descontos_Sobre_Itens(Me)
                Linha.Detalhe_Descontos_Sobre_Itens = Detalhe
            End If
            Return Detalhe
        End Get
    End Property

    ''' <summary>
    ''' A commission percentage after the movement's new discount or surcharge: when Recalcular (the
    ''' discount grew or the surcharge fell) it falls in the proportion the movement's total falls;
    ''' otherwise it stays.
    ''' </summary>
    Public Function Recalcula_Comissao(Percentual_Comissao As Decimal, Recalcular As Boolean) As Decimal
        If Not Recalcular OrElse Descontos_Sobre_Itens.Novo Is Nothing Then Return Percentual_Comissao
        Return Comissao_Proporcional(Percentual_Comissao, Descontos_Sobre_Itens.Total_Anterior, Descontos_Sobre_Itens.Total_Novo)
    End Function

    ''' <summary>The commission percentage falling in the proportion the total fell (the same when it did not).</summary>
    Public Shared Function Comissao_Proporcional(Percentual_Comissao As Decimal, Total_Anterior As Decimal, Total_Novo As Decimal) As Decimal
        If Total_Anterior <= 0 OrElse Total_Novo >= Total_Anterior Then Return Percentual_Comissao
        Return Math.Round(Percentual_Comissao * Total_Novo / Total_Anterior, 2, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Gives the movement the new discount (or surcharge) of the discount screen, for products,
    ''' services and the whole, gives its products the ICMS base less their share of it and totals it again.
    ''' </summary>
    Public Sub Aplica_Desconto()
        Dim Novo = Descontos_Sobre_Itens.Novo
        If Novo Is Nothing Then Exit Sub
        Aplicar_Desconto_Acrescimo(Linha, Novo)
        Controlador_Itens.Configurar_Impostos_Itens()
        Calcula_Campos_Totalizadores(Nothing)
        Movimento_Alterado = True
    End Sub

    ''' <summary>Writes the new discount or surcharge values (and percentages) on the movement's row.</summary>
    Public Shared Sub Aplicar_Desconto_Acrescimo(Movimento As Movimento, Novo As Classe_Novos_Descontos_Acrescimos_Movimento)
        With Movimento
            If Novo.Acrescimo Then
                .Acrescimo_Total_Prod = Novo.Novo_Desc_Acr_Valor_Prod
                .Acrescimo_Total_Prod_Percentual = Novo.Novo_Desc_Acr_Percentual_Prod
                .Acrescimo_Total_Serv = Novo.Novo_Desc_Acr_Valor_Serv
                .Acrescimo_Total_Serv_Percentual = Novo.Novo_Desc_Acr_Percentual_Serv
                .Acrescimo_Total_Geral = Novo.Novo_Desc_Acr_Valor_Geral
                .Acrescimo_Total_Geral_Percentual = Novo.Novo_Desc_Acr_Percentual_Geral
            Else
                .Desconto_Total_Prod = Novo.Novo_Desc_Acr_Valor_Prod
                .Desconto_Total_Prod_Percentual = Novo.Novo_Desc_Acr_Percentual_Prod
                .Desconto_Total_Serv = Novo.Novo_Desc_Acr_Valor_Serv
                .Desconto_Total_Serv_Percentual = Novo.Novo_Desc_Acr_Percentual_Serv
                .Desconto_Total_Geral = Novo.Novo_Desc_Acr_Valor_Geral
                .Desconto_Total_Geral_Percentual = Novo.Novo_Desc_Acr_Percentual_Geral
            End If
        End With
    End Sub

    ''' <summary>
    ''' Applies the new discount or surcharge and, on an entry (Recalcular_Custo), gives each item
    ''' its final cost: its total less its share of the discount, plus its share of the surcharge
    ''' (Preco_Final_Sem_Frete). Objeto_Evento is the screen that waits for it.
    ''' </summary>
    Public Function Recalcula_Itens_A_Partir_De_Desconto_Acrescimo(Entrada_Saida As Tipos_Operacao, Objeto_Evento As Object, Recalcular_Custo As Boolean) As Task
        Aplica_Desconto()
        If Recalcular_Custo AndAlso Entrada_Saida = Tipos_Operacao.Entrada Then
            For Each Parte In Descontos_Sobre_Itens.Lista
                Dim Item = Parte.Item.Linha_Banco_Dados
                Item.Preco_Final_Sem_Frete = Parte.Item.Preco_Total_Com_Desconto - Parte.Desconto + Parte.Acrescimo
            Next
        End If
        Return Task.CompletedTask
    End Function

#End Region

#Region "SAT do movimento"
    Private _Controlador_Movimento_SAT As Classe_Movimento_SAT

    ''' <summary>The CF-e-SAT of the movement.</summary>
    Public ReadOnly Property Controlador_Movimento_SAT As Classe_Movimento_SAT
        Get
            If _Controlador_Movimento_SAT Is Nothing Then _Controlador_Movimento_SAT = New Classe_Movimento_SAT(Me)
            Return _Controlador_Movimento_SAT
        End Get
    End Property
#End Region

#Region "Linha original"
    Private _Linha_Original As Movimento

    ''' <summary>A copy of the movement as it was last read or written (the screen reopens it by its key).</summary>
    Public ReadOnly Property Linha_Original As Movimento
        Get
            Return If(_Linha_Original, Linha)
        End Get
    End Property

    ''' <summary>
    ''' Keeps the copy of the movement read or written, which stays open for editing (Situacao_Linha Editando, which the sale
    ''' screens ask before showing its totals in other price tables or currencies).
    ''' </summary>
    Private Sub Guardar_Linha_Original()
        _Linha_Original = New Movimento
        JaltaRio_Funcoes.Objetos.Transfere_Dados(Linha, _Linha_Original, {"Detalhe_Descontos_Sobre_Itens"}, Nothing, True)
        Situacao_Linha = Situacao_Linha.Editando
    End Sub
#End Region

#Region "Consignação, transação, totais e exclusão"
    ''' <summary>
    ''' Whether the movement belongs to a consignment settlement: generated by it, or of a kind only
    ''' it makes (sale or return of consigned goods, purchase or return of consigned goods).
    ''' </summary>
    Public ReadOnly Property Operacao_Consignacao As Boolean
        Get
            If Retorna_Se_Gerado_Pela_Consignacao Then Return True
            If Linha Is Nothing Then Return False
            Dim Tipos = {JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Venda_Consignado), JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Devolucao_Consignado),
                         JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Operacao_Entrada.Compra_Consignado), JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Operacao_Entrada.Devolucao_Consignado)}
            Return Tipos.Any(Function(T) Equals(CStr(T), Linha.Tipo_Operacao))
        End Get
    End Property

    ''' <summary>The database the movement is read and written on (another movement made from it uses the same).</summary>
    Public Class Dados_Transacao
        Public Property Conexao As String
        Public Property Caminho_ArqID As String
    End Class

    Public ReadOnly Property Transacao As Dados_Transacao
        Get
            Return New Dados_Transacao With {.Conexao = Conexao, .Caminho_ArqID = Caminho_ArqID}
        End Get
    End Property

    ''' <summary>Totals the items into the movement again and tells the screen (after the items' taxes or freight changed).</summary>
    Public Sub Carregar_Totais_Tela_Movimento()
        Calcula_Campos_Totalizadores(Nothing)
        Envia_Propriedade_Alterada("Linha")
    End Sub

    ''' <summary>
    ''' Deletes the movement on the screen from the database with what its save wrote (Apagar_Linha: its items go with it,
    ''' whatever Somente_Movimento says) and starts a new one.
    ''' </summary>
    Public Function Excluir_Linha_Atual(Somente_Movimento As Boolean) As Task
        If Linha Is Nothing OrElse Linha_Nova Then
            Nova_Linha()
            Return Task.CompletedTask
        End If
        Apagar_Linha()
        Nova_Linha()
        Return Task.CompletedTask
    End Function
#End Region

#Region "Importar itens de outro movimento"
    ''' <summary>
    ''' Imports the items another movement's controller holds (a transfer's, a copy's), as Importar_Itens
    ''' does: the origin's person too when Copiar_Cli_For, its products alone when Somente_Produtos.
    ''' The movement's own controller as origin checks its items again instead. The refused items,
    ''' each with why.
    ''' </summary>
    Public Function Importar_Itens_Sem_Configuracao(Controlador_Origem As Classe_Movimento, Copiar_Cli_For As Boolean, Somente_Produtos As Boolean) As Dictionary(Of Movimento_Item, Exception)
        If Controlador_Origem Is Me Then
            Dim Erros = Controlador_Itens.Validar_Itens()
            Calcula_Campos_Totalizadores(Nothing)
            Return Erros
        End If
        Dim Itens = If(Somente_Produtos, Controlador_Origem.Controlador_Itens.Lista_Produtos_Sem_Excluidos, Controlador_Origem.Controlador_Itens.Lista_Sem_Excluidos)
        Return Importar_Itens(Itens, If(Copiar_Cli_For, CObj(Controlador_Origem.Cli_For), Nothing))
    End Function
#End Region

#Region "Cancelar"
    ''' <summary>The budget repriced and written elsewhere stops being edited here: the movement is freed for the others (Controlador_Checkout).</summary>
    Public Sub Cancela_Orcamento()
        If Linha IsNot Nothing AndAlso Linha.Ordem <> 0 Then Controlador_Checkout.Fechou_Movimento(Linha.Ordem)
        Movimento_Alterado = False
    End Sub

    ''' <summary>The screen gives the movement up without writing it: it is freed for the others and a new one starts.</summary>
    Public Sub Cancelar()
        If Linha IsNot Nothing AndAlso Linha.Ordem <> 0 Then Controlador_Checkout.Fechou_Movimento(Linha.Ordem)
        Nova_Linha()
    End Sub
#End Region

End Class
