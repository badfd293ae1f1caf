Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The receiving of a transfer sent to this branch: the transfer chosen (Detalhes_Transferencia,
''' its movement's key) is read into Controlador_Transferencia, and Receber_Transferencia enters
''' its items in this branch as an entry of the entry operation (Detalhe_Operacao_Entrada) from the
''' supplier the box shows (Controlador_Transferencia.Codigo_Cli_For), marking the transfer received. As a
''' search controller it lists the effected transfers to this branch not yet received.
''' A transfer may also come as the file the sending branch wrote (Arquivo_Transferencia, .ts9;
''' Tipo_Transferencia_Arquivo): Validar_Itens_Arquivo_Transferencia reads its items, and the
''' receiving enters them the same way.
''' </summary>
Public Class Classe_Transferencia_Entre_Filiais_Receber_Transferencia
    Inherits S9Classe_Dados(Of Movimento_Transferencias)
    Implements IClasse_Dados_Busca_Simples

    Private _Texto_Pesquisa As String = ""
    Private _Controlador_Transferencia As Classe_Saida_Tela_Transferencia
    Private _Caminho_Arquivo As String = ""
    Private _Tipo_Transferencia As Integer
    Private _Arquivo_Validado As String = ""

    ''' <summary>Tipo_Transferencia of a transfer file (0: a transfer of this database).</summary>
    Public Const Tipo_Transferencia_Arquivo As Integer = 1

    ''' <summary>Where the transfer received comes from (the screen's choice, by its index): 0 a transfer of this database, 1 a transfer file.</summary>
    Public Property Tipo_Transferencia As Integer
        Get
            Return _Tipo_Transferencia
        End Get
        Set(value As Integer)
            _Tipo_Transferencia = If(value = Tipo_Transferencia_Arquivo, Tipo_Transferencia_Arquivo, 0)
            Envia_Propriedade_Alterada("Tipo_Transferencia")
        End Set
    End Property

    ''' <summary>The transfer file (.ts9) chosen.</summary>
    Public Property Caminho_Arquivo As String
        Get
            Return _Caminho_Arquivo
        End Get
        Set(value As String)
            _Caminho_Arquivo = If(value, "")
            Envia_Propriedade_Alterada("Caminho_Arquivo")
        End Set
    End Property

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Carrega_Valor_Configuracao()
    End Sub

    ''' <summary>The transfer being received (movement, items and transfer data).</summary>
    Public ReadOnly Property Controlador_Transferencia As Classe_Saida_Tela_Transferencia
        Get
            If _Controlador_Transferencia Is Nothing Then
                _Controlador_Transferencia = New Classe_Saida_Tela_Transferencia(False)
                ' A blank movement from the start, so the supplier chosen before any transfer is read has a row to go to.
                _Controlador_Transferencia.Nova_Linha()
            End If
            Return _Controlador_Transferencia
        End Get
    End Property

    ''' <summary>The transfer settings (the entry operation kept for receiving).</summary>
    Public ReadOnly Property Controlador_Configuracao As Classe_Saida_Tela_Transferencia_Configuracoes
        Get
            Return Controlador_Transferencia.Controlador_Configuracao
        End Get
    End Property

    ''' <summary>
    ''' The transfer chosen, by its number among those the search lists (each branch numbers its own); Valor_Salvar is
    ''' the transfer's movement.
    ''' </summary>
    Public ReadOnly Property Detalhes_Transferencia As New Detalhes_Sub_Tabela(Of Movimento_Transferencias)(S9DbContext.Conexao, "Numero", "Descricao", "Ordem_Movimento", Filtro:=A_Receber())

    ''' <summary>The entry operation of the receiving.</summary>
    Public ReadOnly Property Detalhe_Operacao_Entrada As New Detalhes_Sub_Tabela(Of Operacoes)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The filters of the transfer search.</summary>
    Public ReadOnly Property Controlador_Filtro As Classe_Configuracoes_Filtros_Transferencia
        Get
            Return Controlador_Transferencia.Controlador_Filtro
        End Get
    End Property

    ''' <summary>Whether the search reads the products' photos.</summary>
    Public Property Pesquisar_Fotos As Boolean

    ''' <summary>The entry operation of the settings becomes the receiving's.</summary>
    Public Sub Carrega_Valor_Configuracao()
        Dim Ordem = Controlador_Configuracao.ORDEM_OPERACAO_ENTRADA
        If Ordem = 0 Then Detalhe_Operacao_Entrada.Inicializar() Else Detalhe_Operacao_Entrada.Valor_Salvar = Ordem
    End Sub

    ''' <summary>Back to no transfer chosen, the settings' operation and no supplier.</summary>
    Public Sub Limpar_Campos()
        Detalhes_Transferencia.Inicializar()
        Caminho_Arquivo = ""
        _Arquivo_Validado = ""
        Controlador_Transferencia.Nova_Linha()
        Controlador_Transferencia.Codigo_Cli_For = ""
        Controlador_Transferencia.Nome_Cli_For = ""
        Carrega_Valor_Configuracao()
    End Sub

    Private Function Ordem_Movimento_Transferencia() As Integer
        Dim Ordem = Classe_Configuracoes_Filtros_Movimento.Ordem_Detalhe(Detalhes_Transferencia)
        If Ordem = 0 Then Throw New Campo_Obrigatorio_Branco("Transferência", "Informe a transferência a receber.")
        Return Ordem
    End Function

    ''' <summary>
    ''' Reads the chosen transfer with its items, to be confirmed; only an effected transfer to this
    ''' branch, not yet received, may be received.
    ''' </summary>
    Public Sub Carregar_Transferencia_Confirmacao()
        Dim Ordem = Ordem_Movimento_Transferencia()
        Controlador_Transferencia.Pesquisa_Linha(Ordem, 0, True)
        If Not Controlador_Transferencia.Achou_Linha Then Throw New Campo_Incorreto("Transferência", "A transferência não foi encontrada.")
        Dim Dados = Controlador_Transferencia.Controlador_Saida_Transferencia.Linha
        Validar_Recebimento(Dados, If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem)))
    End Sub

    ''' <summary>Refuses a transfer that is pending, goes to another branch or was already received.</summary>
    Public Shared Sub Validar_Recebimento(Dados As Movimento_Transferencias, Ordem_Filial_Atual As Integer)
        If Dados Is Nothing Then Throw New Campo_Obrigatorio_Branco("Transferência", "Informe a transferência a receber.")
        If Dados.Situacao <> Classe_Movimento_Transferencias.Codigo(Enumerador.Situacao_Transferencia.Efetivada) Then Throw New Campo_Incorreto("Transferência", "Esta transferência ainda não foi efetivada.")
        If Dados.Ordem_Filial_Para <> Ordem_Filial_Atual Then Throw New Campo_Incorreto("Transferência", "Esta transferência não é destinada a esta filial.")
        If Dados.Ordem_Movimento_Entrada <> 0 Then Throw New Campo_Incorreto("Transferência", "Esta transferência já foi recebida.")
    End Sub

    ''' <summary>
    ''' Enters the items of the transfer in this branch as an entry of the entry operation from the
    ''' supplier chosen, and marks the transfer received by that entry. An item refused stops it.
    ''' </summary>
    Public Sub Receber_Transferencia(Tela As System.Windows.Threading.Dispatcher)
        Dim De_Arquivo = Tipo_Transferencia = Tipo_Transferencia_Arquivo
        If De_Arquivo Then
            If _Arquivo_Validado = "" OrElse _Arquivo_Validado <> Caminho_Arquivo Then Validar_Itens_Arquivo_Transferencia(Tela)
        Else
            Carregar_Transferencia_Confirmacao()
        End If
        ' The supplier is the one the box shows (Codigo_Cli_For): Ordem_Cli_For is the customer of the transfer read (Carregar).
        Dim Ordem_Fornecedor = If(Controlador_Transferencia.Controlador_Cli_For.Acha1_Movimento_Codigo(Controlador_Transferencia.Codigo_Cli_For), Controlador_Transferencia.Controlador_Cli_For.Linha.Ordem, 0)
        Dim Ordem_Operacao = Classe_Configuracoes_Filtros_Movimento.Ordem_Detalhe(Detalhe_Operacao_Entrada)
        If Ordem_Operacao = 0 Then Throw New Campo_Obrigatorio_Branco("Operação de Entrada", "Informe a operação de entrada.")
        If Ordem_Fornecedor = 0 Then Throw New Campo_Obrigatorio_Branco("Fornecedor", "Informe o fornecedor da entrada.")

        Dim Entrada = Controlador_Transferencia.Controlador_Entrada_Transferencia
        Entrada.Nova_Linha()
        Dim Operacao As Operacoes
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Operacao = Contexto.Set(Of Operacoes)().FirstOrDefault(Function(O) O.Ordem = Ordem_Operacao)
        End Using
        If Operacao Is Nothing Then Throw New Campo_Incorreto("Operação de Entrada", "A operação de entrada não foi encontrada.")
        Entrada.Troca_Operacao(Operacao)
        Entrada.Inicia_Cli_For(Ordem_Fornecedor)
        Dim Erros = Lancar_Itens(Entrada, Controlador_Transferencia.Controlador_Itens.Lista_Sem_Excluidos)
        If Erros.Count > 0 Then
            Throw New Campo_Incorreto("Produtos", String.Join(vbNewLine, Erros.Select(Function(E) E.Key.Linha_Banco_Dados.Codigo & ": " & E.Value.Message)))
        End If
        Entrada.Gravar()

        If De_Arquivo Then
            ' The file's transfer is not a row of this database: nothing to mark; the same file is not taken twice in a row.
            _Arquivo_Validado = ""
            Exit Sub
        End If

        With Controlador_Transferencia.Controlador_Saida_Transferencia
            .Linha.Ordem_Movimento_Entrada = CInt(Entrada.Linha.Ordem)
            .Linha.Ordem_Operacao_Entrada = Ordem_Operacao
            .Gravar_Linha()
        End With
    End Sub

    ''' <summary>
    ''' The items of the transfer (of this database or of a file) enter the entry, their products counting in this
    ''' branch's stock (Marcar_Estoque_Efetivado) as they left the origin's; the items refused are returned.
    ''' </summary>
    Public Shared Function Lancar_Itens(Entrada As Classe_Movimento_Entrada_Tela_Entrada, Itens As IEnumerable(Of Movimento_Item)) As Dictionary(Of Movimento_Item, Exception)
        Dim Erros = Entrada.Importar_Itens(Itens, Nothing)
        Classe_Movimento_Entrada_Tela_Entrada.Marcar_Estoque_Efetivado(Entrada.Linha, Entrada.Controlador_Itens.Lista_Produtos_Sem_Excluidos, True)
        Return Erros
    End Function

    ''' <summary>
    ''' Reads the items of the transfer file chosen into the transfer's items (the grid), each product
    ''' found in this database by its code; the items whose product is not registered here or whose
    ''' quantity or price is refused are listed in the error, and the file is not taken.
    ''' </summary>
    Public Sub Validar_Itens_Arquivo_Transferencia(Tela As System.Windows.Threading.Dispatcher)
        _Arquivo_Validado = ""
        Dim Caminho = Caminho_Arquivo.Trim
        If Caminho = "" Then Throw New Campo_Obrigatorio_Branco("Arquivo", "Informe o arquivo de transferência.")
        If Not System.IO.File.Exists(Caminho) Then Throw New Campo_Incorreto("Arquivo", "O arquivo de transferência não foi encontrado.")
        Dim Arquivo As Arquivo_Transferencia
        Try
            Arquivo = Arquivo_Transferencia.Ler(Caminho)
        Catch ex As InvalidOperationException
            Throw New Campo_Incorreto("Arquivo", "O arquivo não é um arquivo de transferência válido.")
        End Try
        If Arquivo.Itens.Count = 0 Then Throw New Campo_Incorreto("Arquivo", "O arquivo de transferência não tem itens.")

        Dim Itens = Controlador_Transferencia.Controlador_Itens
        Dim Erros As New List(Of String)
        Dim Lidos As New List(Of Movimento_Item)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            For Each Linha_Arquivo In Arquivo.Itens
                Dim Codigo = If(Linha_Arquivo.Codigo, "")
                Dim Produto = Contexto.Set(Of Prod_Serv)().AsNoTracking().Where(Function(P) P.Codigo = Codigo).Select(Function(P) New With {P.Ordem, P.Nome}).FirstOrDefault()
                If Produto Is Nothing Then
                    Erros.Add(Codigo & ": produto não cadastrado nesta base.")
                    Continue For
                End If
                Dim Item = Itens.Instanciar_Linha()
                With Item.Linha_Banco_Dados
                    .Ordem_Prod_Serv = CInt(Produto.Ordem)
                    .Codigo = Codigo
                    .Nome = Produto.Nome
                    .Tipo = Linha_Arquivo.Tipo
                    .Ordem_Cor = Linha_Arquivo.Ordem_Cor
                    .Ordem_Tamanho = Linha_Arquivo.Ordem_Tamanho
                    .Ordem_Edicao = Linha_Arquivo.Ordem_Edicao
                End With
                Item.Controlador_Movimento_Item = Itens
                Item.Preco_Unitario = Linha_Arquivo.Preco_Unitario
                Item.Quantidade = Linha_Arquivo.Quantidade
                Try
                    Itens.Validar_Item(Item, True)
                    Lidos.Add(Item)
                Catch ex As Exception
                    Erros.Add(Codigo & ": " & ex.Message)
                End Try
            Next
        End Using

        Dim Mostrar = Sub()
                          Itens.Inicia_Lista_Editavel()
                          For Each Item In Lidos
                              Itens.Lista_Adiciona_Linha(Item)
                          Next
                      End Sub
        If Tela Is Nothing OrElse Tela.CheckAccess() Then Mostrar() Else Tela.Invoke(Mostrar)

        If Erros.Count > 0 Then Throw New Campo_Incorreto("Arquivo", "Itens do arquivo não aceitos:" & vbNewLine & String.Join(vbNewLine, Erros))
        _Arquivo_Validado = Caminho_Arquivo
    End Sub

#Region "Busca"

    ''' <summary>Searches the effected transfers to this branch not yet received whose number or description holds the text.</summary>
    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        _Texto_Pesquisa = If(Texto, "").Trim
        MyBase.Pesquisar()
    End Sub

    ''' <summary>The effected transfers to this branch not yet received.</summary>
    Private Shared Function A_Receber() As Linq.Expressions.Expression(Of Func(Of Movimento_Transferencias, Boolean))
        Dim Efetivada = Classe_Movimento_Transferencias.Codigo(Enumerador.Situacao_Transferencia.Efetivada)
        Dim Filial = If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem))
        Return Function(T) T.Situacao = Efetivada AndAlso T.Ordem_Filial_Para = Filial AndAlso T.Ordem_Movimento_Entrada = 0
    End Function

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Texto = _Texto_Pesquisa
        Dim Consulta = Contexto_Pesquisa.Set(Of Movimento_Transferencias)().Where(A_Receber())
        If Texto <> "" Then Consulta = Consulta.Where(Function(T) T.Numero.Contains(Texto) OrElse T.Descricao.Contains(Texto))
        Return Consulta.OrderByDescending(Function(T) T.Ordem).ToList().
            Select(Function(T) New Movimento_Transferencia_Detalhes With {.Ordem = T.Ordem, .Numero = T.Numero, .Ordem_Movimento = T.Ordem_Movimento, .Descricao = T.Descricao, .Situacao = T.Situacao, .Data = T.Data_Transferencia}).AsQueryable()
    End Function

#End Region

End Class
