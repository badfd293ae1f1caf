Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Movimento
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The transfer of goods between branches: an exit movement of the current branch with its items,
''' whose transfer data (Controlador_Saida_Transferencia: number, description, branch it goes to,
''' situation) stays pending until it is effected. Somente_Busca makes a controller used only to
''' search transfers.
''' </summary>
Public Class Classe_Saida_Tela_Transferencia
    Inherits Classe_Movimento(Of Movimento_Item_Saida, Classe_Movimento_Item_Saida_Tela_Saida)

    Private ReadOnly _Somente_Busca As Boolean
    Private ReadOnly _Controlador_Saida_Transferencia As New Classe_Movimento_Transferencias
    Private _Achou_Linha As Boolean
    Private _Controlador_Entrada_Transferencia As Classe_Movimento_Entrada_Tela_Entrada

    Public Sub New(Somente_Busca As Boolean)
        MyBase.New(S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.Saida, New Classe_Movimento_Item_Saida_Tela_Saida)
        _Somente_Busca = Somente_Busca
    End Sub

    Public ReadOnly Property Somente_Busca As Boolean
        Get
            Return _Somente_Busca
        End Get
    End Property

    ''' <summary>The exit screen's settings, with the lots and serial numbers taken from the item's line, where the transfer's header has them.</summary>
    Protected Overrides Function Criar_Configuracoes() As Classe_Configuracoes_Tela_Saida
        Dim Configuracoes = MyBase.Criar_Configuracoes()
        Configuracoes.PRODUTO_LOTE_UM_POR_LINHA = True
        Configuracoes.PRODUTO_SERIE_UM_POR_LINHA = True
        Return Configuracoes
    End Function

    Public Overrides ReadOnly Property Entrada_Saida_Enum As Tipos_Operacao
        Get
            Return Tipos_Operacao.Saida
        End Get
    End Property

    ''' <summary>The transfer data of the movement.</summary>
    Public ReadOnly Property Controlador_Saida_Transferencia As Classe_Movimento_Transferencias
        Get
            Return _Controlador_Saida_Transferencia
        End Get
    End Property

    ''' <summary>The entry the receiving branch makes of the transfer (its customer, operation and item taxes).</summary>
    Public ReadOnly Property Controlador_Entrada_Transferencia As Classe_Movimento_Entrada_Tela_Entrada
        Get
            If _Controlador_Entrada_Transferencia Is Nothing Then _Controlador_Entrada_Transferencia = New Classe_Movimento_Entrada_Tela_Entrada
            Return _Controlador_Entrada_Transferencia
        End Get
    End Property

    Private _Codigo_Cli_For As String = ""
    Private _Nome_Cli_For As String = ""
    Private _Ordem_Operacao As Integer
    Private _Codigo_Operacao As String = ""
    Private _Nome_Operacao As String = ""

    ''' <summary>The customer record the transfer goes to (the movement's customer).</summary>
    Public Property Ordem_Cli_For As Integer
        Get
            Return If(Linha Is Nothing, 0, Linha.Ordem_Cli_For)
        End Get
        Set(value As Integer)
            If Linha IsNot Nothing Then Linha.Ordem_Cli_For = value
            Envia_Propriedade_Alterada("Ordem_Cli_For")
        End Set
    End Property

    ''' <summary>The code of the transfer's customer, as typed or found.</summary>
    Public Property Codigo_Cli_For As String
        Get
            Return _Codigo_Cli_For
        End Get
        Set(value As String)
            _Codigo_Cli_For = If(value, "")
            Envia_Propriedade_Alterada("Codigo_Cli_For")
        End Set
    End Property

    Public Property Nome_Cli_For As String
        Get
            Return _Nome_Cli_For
        End Get
        Set(value As String)
            _Nome_Cli_For = If(value, "")
            Envia_Propriedade_Alterada("Nome_Cli_For")
        End Set
    End Property

    ''' <summary>The exit operation of the transfer (an operation of kind Transferencia).</summary>
    Public Property Ordem_Operacao As Integer
        Get
            Return _Ordem_Operacao
        End Get
        Set(value As Integer)
            _Ordem_Operacao = value
            Envia_Propriedade_Alterada("Ordem_Operacao")
        End Set
    End Property

    Public Property Codigo_Operacao As String
        Get
            Return _Codigo_Operacao
        End Get
        Set(value As String)
            _Codigo_Operacao = If(value, "")
            Envia_Propriedade_Alterada("Codigo_Operacao")
        End Set
    End Property

    Public Property Nome_Operacao As String
        Get
            Return _Nome_Operacao
        End Get
        Set(value As String)
            _Nome_Operacao = If(value, "")
            Envia_Propriedade_Alterada("Nome_Operacao")
        End Set
    End Property

    ''' <summary>Whether the last Pesquisa_Linha found the transfer.</summary>
    Public ReadOnly Property Achou_Linha As Boolean
        Get
            Return _Achou_Linha
        End Get
    End Property

    ''' <summary>A new movement with a new pending transfer, with the entry operation of the settings.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        _Controlador_Saida_Transferencia.Nova_Linha()
        Codigo_Cli_For = "" : Nome_Cli_For = ""
        Ordem_Operacao = 0 : Codigo_Operacao = "" : Nome_Operacao = ""
        _Controlador_Saida_Transferencia.Detalhe_Operacao_Entrada.Valor_Salvar = Controlador_Configuracao.ORDEM_OPERACAO_ENTRADA
    End Sub

    ''' <summary>
    ''' Reads the transfer: by the movement's key (Usar_Ordem, or no code given) or by the
    ''' transfer's number (Procura_Codigo); a new transfer when none is found (Achou_Linha False).
    ''' </summary>
    Public Function Pesquisa_Linha(Ordem_Localizar As Object, Optional Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False) As Task
        Dim Ordem_Movimento As Long = 0
        Dim Codigo = CStr(If(Procura_Codigo, ""))
        If Usar_Ordem OrElse Codigo = "" OrElse Codigo = "0" Then
            Ordem_Movimento = CLng(If(Ordem_Localizar, 0))
        ElseIf _Controlador_Saida_Transferencia.Acha1(Function(T) T.Numero = Codigo, Nothing, True) Then
            Ordem_Movimento = _Controlador_Saida_Transferencia.Linha.Ordem_Movimento
        End If
        _Achou_Linha = Ordem_Movimento <> 0 AndAlso Acha1(Ordem_Movimento)
        If _Achou_Linha Then
            _Controlador_Saida_Transferencia.Pesquisar(CInt(Linha.Ordem))
            ' The products grid's "Série / Lote" column shows those the items read move.
            For Each Item In Controlador_Itens.Lista.OfType(Of Movimento_Item_Saida)()
                Item.Serie = String.Join(", ", Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie.Select(Function(S) S.Serie))
                Item.Lote = String.Join(", ", Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Lote.Select(Function(L) L.Lote))
            Next
        Else
            Nova_Linha()
        End If
        Return Task.CompletedTask
    End Function

    ''' <summary>
    ''' Checks the description and the branch the transfer goes to, and makes the customer record
    ''' of that branch the movement's customer. False when the branch is not found.
    ''' </summary>
    Public Function Pesquisar_Cliente_Transferencia(Descricao As String) As Task(Of Boolean)
        Dim Transferencia = _Controlador_Saida_Transferencia.Linha
        If String.IsNullOrWhiteSpace(Descricao) Then Throw New Campo_Obrigatorio_Branco("Descrição", "Informe a descrição da transferência.")
        If Transferencia.Ordem_Filial_Para = 0 Then Throw New Campo_Obrigatorio_Branco("Destino", "Informe a filial de destino.")
        Transferencia.Descricao = Descricao
        Dim Filial_Para As Filiais
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Dim Ordem_Para = Transferencia.Ordem_Filial_Para
            Filial_Para = Contexto.Set(Of Filiais)().FirstOrDefault(Function(F) F.Ordem = Ordem_Para)
        End Using
        If Filial_Para Is Nothing Then Return Task.FromResult(False)
        If Filial_Para.Ordem_Cli_For = 0 Then Throw New Campo_Incorreto("Destino", "A filial de destino não tem cadastro de cliente.")
        Linha.Ordem_Cli_For = Filial_Para.Ordem_Cli_For
        Return Task.FromResult(True)
    End Function

    ''' <summary>
    ''' Writes the movement and its pending transfer, numbered by the movement's sequence (as its screen and searches show it),
    ''' and starts its first item, so that items can be entered.
    ''' </summary>
    Public Sub Iniciar_Transferencia()
        Validar_Destino(Linha.Ordem_Filial, _Controlador_Saida_Transferencia.Linha.Ordem_Filial_Para)
        Gravar()
        _Controlador_Saida_Transferencia.Linha.Ordem_Movimento = CInt(Linha.Ordem)
        _Controlador_Saida_Transferencia.Linha.Numero = CStr(Linha.Sequencia)
        _Controlador_Saida_Transferencia.Gravar_Linha()
        Iniciar_Proximo_Item()
    End Sub

    ''' <summary>Refuses a transfer to no branch or to the branch it leaves from.</summary>
    Public Shared Sub Validar_Destino(Ordem_Filial As Integer, Ordem_Filial_Para As Integer)
        If Ordem_Filial_Para = 0 Then Throw New Campo_Obrigatorio_Branco("Destino", "Informe a filial de destino.")
        If Ordem_Filial_Para = Ordem_Filial Then Throw New Campo_Incorreto("Destino", "A filial de destino deve ser diferente da filial de origem.")
    End Sub

    ''' <summary>Refuses a transfer with no item or with an item of no quantity.</summary>
    Public Sub Validar_Movimento_Incompleto()
        Validar_Itens_Transferencia(Controlador_Itens.Lista_Sem_Excluidos)
    End Sub

    Public Shared Sub Validar_Itens_Transferencia(Itens As IEnumerable(Of Movimento_Item))
        If Itens Is Nothing OrElse Not Itens.Any Then Throw New Campo_Obrigatorio_Branco("Produtos", "Informe ao menos um produto para transferir.")
        If Itens.Any(Function(I) I.Quantidade <= 0) Then Throw New Campo_Incorreto("Quantidade", "Há produto sem quantidade na transferência.")
    End Sub

    ''' <summary>Only a pending transfer, to another branch, may be effected.</summary>
    Public Sub Validar_Efetivar_Transferencia()
        If Not _Controlador_Saida_Transferencia.Pendente Then Throw New Movimentacao_Ja_Efetivada("Esta transferência já foi efetivada.")
        Validar_Destino(Linha.Ordem_Filial, _Controlador_Saida_Transferencia.Linha.Ordem_Filial_Para)
    End Sub

    ''' <summary>
    ''' Writes the movement with its products leaving the origin's stock (Marcar_Estoque_Efetivado) and marks the
    ''' transfer effected today. True when written; when the writing fails the items stay as they were.
    ''' </summary>
    Public Function Efetivar_Movimento() As Boolean
        Dim Erro = Gravar_Estoque_Efetivado(True)
        If Erro IsNot Nothing Then Throw Erro
        With _Controlador_Saida_Transferencia
            .Linha.Ordem_Movimento = CInt(Linha.Ordem)
            .Linha.Situacao = Classe_Movimento_Transferencias.Codigo(Situacao_Transferencia.Efetivada)
            .Linha.Data_Transferencia = Date.Today
            .Linha.Ordem_Usuario_Confirmou = If(Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Usuario_Atual.Instancia.Ordem))
            .Gravar_Linha()
        End With
        Return True
    End Function

    ''' <summary>An effected transfer already received by the other branch cannot be undone.</summary>
    Public Sub Validar_Desefetivar_Transferencia()
        If _Controlador_Saida_Transferencia.Pendente Then Throw New Campo_Incorreto("Situação", "Esta transferência não foi efetivada.")
        If _Controlador_Saida_Transferencia.Linha.Ordem_Movimento_Entrada <> 0 Then Throw New Campo_Incorreto("Situação", "Esta transferência já foi recebida pela filial de destino.")
    End Sub

    ''' <summary>
    ''' After the screen confirms (Confirmar_Desefetivacao), puts the products back in the origin's stock and the
    ''' transfer back to pending. True when undone.
    ''' </summary>
    Public Function Desefetivar_Movimento(Ordem_Motivo As Integer, Pedir_Confirmacao As Boolean) As Boolean
        If Pedir_Confirmacao AndAlso Not Confirmar_Desefetivar() Then Return False
        Dim Erro = Gravar_Estoque_Efetivado(False)
        If Erro IsNot Nothing Then Throw Erro
        With _Controlador_Saida_Transferencia
            .Linha.Situacao = Classe_Movimento_Transferencias.Codigo(Situacao_Transferencia.Pendente)
            .Linha.Data_Transferencia = Nothing
            .Gravar_Linha()
        End With
        Return True
    End Function

    ''' <summary>Refuses to delete a transfer that has fiscal documents issued.</summary>
    Public Sub Validar_Documentos_Fiscais_Emitidos()
        Controlador_Documentos_Fiscais.Pesquisar(CInt(Linha.Ordem))
        If Controlador_Documentos_Fiscais.Lista IsNot Nothing AndAlso Controlador_Documentos_Fiscais.Lista.Count > 0 Then
            Throw New Campo_Incorreto("Documentos Fiscais", "Esta transferência tem documentos fiscais emitidos e não pode ser apagada.")
        End If
    End Sub

    ''' <summary>Deletes the transfer data with the movement.</summary>
    Public Overrides Sub Apagar_Linha()
        If _Controlador_Saida_Transferencia.Linha IsNot Nothing AndAlso Not _Controlador_Saida_Transferencia.Linha_Nova Then _Controlador_Saida_Transferencia.Apagar_Linha()
        MyBase.Apagar_Linha()
    End Sub

    Private _Controlador_Filtro As Classe_Configuracoes_Filtros_Transferencia
    Private _Controlador_Configuracao As Classe_Saida_Tela_Transferencia_Configuracoes

    ''' <summary>The filters of the transfer search.</summary>
    Public ReadOnly Property Controlador_Filtro As Classe_Configuracoes_Filtros_Transferencia
        Get
            If _Controlador_Filtro Is Nothing Then _Controlador_Filtro = New Classe_Configuracoes_Filtros_Transferencia
            Return _Controlador_Filtro
        End Get
    End Property

    ''' <summary>The settings of the transfers (operations, repeated products).</summary>
    Public ReadOnly Property Controlador_Configuracao As Classe_Saida_Tela_Transferencia_Configuracoes
        Get
            If _Controlador_Configuracao Is Nothing Then _Controlador_Configuracao = New Classe_Saida_Tela_Transferencia_Configuracoes
            Return _Controlador_Configuracao
        End Get
    End Property

    ''' <summary>
    ''' Puts the operations of the settings into the transfer being entered: the exit operation of
    ''' the movement and the entry operation the receiving branch will use.
    ''' </summary>
    Public Sub Carrega_Valor_Configuracao()
        Dim Ordem_Saida = Controlador_Configuracao.ORDEM_OPERACAO_SAIDA
        If Ordem_Saida <> 0 Then
            Using Contexto As New S9DbContext(S9DbContext.Conexao)
                Dim Operacao = Contexto.Set(Of Operacoes)().FirstOrDefault(Function(O) O.Ordem = Ordem_Saida)
                If Operacao IsNot Nothing Then
                    Ordem_Operacao = Operacao.Ordem
                    Codigo_Operacao = Operacao.Codigo
                    Nome_Operacao = Operacao.Nome
                End If
            End Using
        End If
        If _Controlador_Saida_Transferencia.Linha IsNot Nothing AndAlso _Controlador_Saida_Transferencia.Pendente Then
            _Controlador_Saida_Transferencia.Linha.Ordem_Operacao_Entrada = Controlador_Configuracao.ORDEM_OPERACAO_ENTRADA
        End If
    End Sub

    ''' <summary>
    ''' The transfer search: the transfers that meet Controlador_Filtro whose number or description
    ''' holds the text searched, newest first, read as Movimento_Transferencia_Detalhes.
    ''' </summary>
    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Consulta = Controlador_Filtro.Filtrar(Contexto_Pesquisa.Set(Of Movimento_Transferencias)())
        Dim Texto = If(Texto_Pesquisa, "").Trim
        If Texto <> "" Then Consulta = Consulta.Where(Function(T) T.Numero.Contains(Texto) OrElse T.Descricao.Contains(Texto))
        Return Consulta.OrderByDescending(Function(T) T.Ordem).ToList().
            Select(Function(T) New Movimento_Transferencia_Detalhes With {.Ordem = T.Ordem, .Numero = T.Numero, .Ordem_Movimento = T.Ordem_Movimento, .Descricao = T.Descricao, .Situacao = T.Situacao, .Data = T.Data_Transferencia}).AsQueryable()
    End Function

#Region "Foto do produto"
    Private _Foto_Produto_Atual As String

    ''' <summary>The picture (Base64) of the product being entered in the transfer (Nothing: none).</summary>
    Public Property Foto_Produto_Atual As String
        Get
            Return _Foto_Produto_Atual
        End Get
        Set(value As String)
            _Foto_Produto_Atual = value
            Envia_Propriedade_Alterada("Foto_Produto_Atual")
        End Set
    End Property

    ''' <summary>Shows the first picture the product keeps (Nothing when it keeps none).</summary>
    Public Sub Carrega_Foto_Produto_Transferencia(Ordem_Prod_Serv As Integer)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Foto_Produto_Atual = Contexto.Set(Of Prod_Serv_Fotos)().Where(Function(F) F.Ordem_Prod_Serv = Ordem_Prod_Serv).OrderBy(Function(F) F.Ordem).Select(Function(F) F.Foto).FirstOrDefault()
        End Using
    End Sub
#End Region

End Class
