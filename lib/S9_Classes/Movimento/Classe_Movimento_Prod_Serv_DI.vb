Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The import declarations (DI) of an item of a movement (table View_Movimento_Prod_Serv_DI): Pesquisar_Item reads
''' those of the item into Lista; Gravar_Linha checks and writes the one being typed; Remover_DI deletes declarations
''' with their additions (Controlador_Prod_Serv_DI_Adicao, read for the declaration being edited).
''' </summary>
Public Class Classe_Movimento_Prod_Serv_DI
    Inherits S9Classe_Dados(Of View_Movimento_Prod_Serv_DI)

    Private ReadOnly _Item As Movimento_Item

    Public Sub New(Item As Movimento_Item)
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        _Item = Item
    End Sub

    ''' <summary>The transport routes offered for Via_Transporte (code and name).</summary>
    Public Shared ReadOnly Property Vias_Transporte As Lista_Combo = Ex_Enumeradores.Listar(Of Enumerador.Movimento.Via_Transporte)(Nothing)

    ''' <summary>The kinds of import offered for Forma_Importacao (code and name).</summary>
    Public Shared ReadOnly Property Formas_Importacao As Lista_Combo = Ex_Enumeradores.Listar(Of Enumerador.Movimento.Forma_Importacao)(Nothing)

    ''' <summary>The exporter of the declaration.</summary>
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For, View_Movimento_Prod_Serv_DI)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The additions of the declaration being edited.</summary>
    Public ReadOnly Property Controlador_Prod_Serv_DI_Adicao As New Classe_Movimento_Prod_Serv_DI_Adicao

    Private ReadOnly Property Ordem_Item As Integer
        Get
            Return If(_Item Is Nothing OrElse _Item.Linha_Banco_Dados Is Nothing, 0, _Item.Linha_Banco_Dados.Ordem)
        End Get
    End Property

    Public Overrides Property Linha As View_Movimento_Prod_Serv_DI
        Get
            Return MyBase.Linha
        End Get
        Set(value As View_Movimento_Prod_Serv_DI)
            MyBase.Linha = value
            If value Is Nothing Then Exit Property
            Detalhe_Fornecedor.Valor_Salvar = value.Ordem_Exportador
            Controlador_Prod_Serv_DI_Adicao.Ordem_DI = value.Ordem
        End Set
    End Property

    ''' <summary>Reads the declarations of the item.</summary>
    Public Sub Pesquisar_Item()
        Dim Ordem = Ordem_Item
        Executa_Pesquisa(Contexto_Lista.Set(Of View_Movimento_Prod_Serv_DI)().
                            Where(Function(D) D.Ordem_Movimento_Prod_Serv = Ordem).OrderBy(Function(D) D.Numero_DI), 0, True)
    End Sub

    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Ordem_Movimento_Prod_Serv = Ordem_Item
    End Sub

    ''' <summary>Reads the declaration of key Ordem to edit it.</summary>
    Public Sub Acha1_DI(Ordem As Integer)
        Acha1(Ordem, Nothing, True)
    End Sub

    ''' <summary>When the number typed is that of a declaration the item already has, that declaration is read to be edited.</summary>
    Public Sub Acha1_DI_Numero()
        If Linha Is Nothing OrElse String.IsNullOrWhiteSpace(Linha.Numero_DI) OrElse Linha.Ordem <> 0 Then Exit Sub
        Dim Numero = Linha.Numero_DI.Trim()
        Dim Existente = If(Lista, New List(Of View_Movimento_Prod_Serv_DI)).OfType(Of View_Movimento_Prod_Serv_DI)().FirstOrDefault(Function(D) D.Numero_DI = Numero)
        If Existente IsNot Nothing Then Acha1_DI(Existente.Ordem)
    End Sub

    ''' <summary>
    ''' Checks a declaration: number, date of registration, exporter, place, state and date of the clearance, transport,
    ''' kind of import and, for an import on behalf of others or by order, the acquirer's CNPJ and state.
    ''' </summary>
    Public Shared Sub Validar(D As View_Movimento_Prod_Serv_DI)
        If String.IsNullOrWhiteSpace(D.Numero_DI) Then Throw New Campo_Obrigatorio_Branco("Número da DI", "Informe o número da declaração de importação.")
        If Not D.Data_Registro.HasValue Then Throw New Campo_Obrigatorio_Branco("Data da DI", "Informe a data de registro da declaração.")
        If D.Ordem_Exportador = 0 Then Throw New Campo_Obrigatorio_Branco("Fornecedor", "Informe o exportador.")
        If String.IsNullOrWhiteSpace(D.Local_Desembaraco) Then Throw New Campo_Obrigatorio_Branco("Local", "Informe o local do desembaraço aduaneiro.")
        If String.IsNullOrWhiteSpace(D.UF_Desembaraco) Then Throw New Campo_Obrigatorio_Branco("UF", "Informe a UF do desembaraço aduaneiro.")
        If Not D.Data_Desembaraco.HasValue Then Throw New Campo_Obrigatorio_Branco("Data", "Informe a data do desembaraço aduaneiro.")
        If String.IsNullOrWhiteSpace(D.Via_Transporte) Then Throw New Campo_Obrigatorio_Branco("Via de Transporte", "Informe a via de transporte internacional.")
        If String.IsNullOrWhiteSpace(D.Forma_Importacao) Then Throw New Campo_Obrigatorio_Branco("Forma de Importação", "Informe a forma de importação.")
        If D.Forma_Importacao.Trim() <> "1" Then
            If String.IsNullOrWhiteSpace(D.CNPJ_Adquirente) Then Throw New Campo_Obrigatorio_Branco("CNPJ Adquirente", "Informe o CNPJ do adquirente ou encomendante.")
            If String.IsNullOrWhiteSpace(D.UF_Adquirente) Then Throw New Campo_Obrigatorio_Branco("UF Adquirente", "Informe a UF do adquirente ou encomendante.")
        End If
    End Sub

    ''' <summary>Checks and writes the declaration being typed, then reads the item's declarations again.</summary>
    Public Overrides Sub Gravar_Linha()
        Linha.Ordem_Movimento_Prod_Serv = Ordem_Item
        Linha.Ordem_Exportador = CInt(Val(If(Detalhe_Fornecedor.Valor_Salvar, 0)))
        Validar(Linha)
        MyBase.Gravar_Linha()
        Controlador_Prod_Serv_DI_Adicao.Ordem_DI = Linha.Ordem
        Pesquisar_Item()
    End Sub

    ''' <summary>Deletes the declarations given and their additions.</summary>
    Public Sub Remover_DI(Declaracoes As IEnumerable(Of View_Movimento_Prod_Serv_DI))
        Dim Chaves = Declaracoes.Select(Function(D) D.Ordem).ToList()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Adicoes = Contexto.Set(Of View_Movimento_Prod_Serv_DI_Adicao)()
            Adicoes.RemoveRange(Adicoes.Where(Function(A) Chaves.Contains(A.Ordem_Movimento_Prod_Serv_DI)).ToList())
            Dim DIs = Contexto.Set(Of View_Movimento_Prod_Serv_DI)()
            DIs.RemoveRange(DIs.Where(Function(D) Chaves.Contains(D.Ordem)).ToList())
            Contexto.SaveChanges()
        End Using
        Pesquisar_Item()
        Nova_Linha()
    End Sub

End Class
