Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The consumption bills (table Contas_Consumo: energy, water, gas, telephone bills that give PIS/COFINS
''' credit): the supplier (Detalhe_Cli_For), kind and class of consumption, document situation, note number and
''' series, issue and entry dates, total and consumed value, with their items (Controlador_Itens). The search lists
''' them (the view Contas_Consumo_Detalhe, with the supplier's name) by note number or supplier name within the filters of
''' Controlador_Filtro.
''' </summary>
Public Class Classe_Contas_Consumo
    Inherits S9Classe_Dados(Of Contas_Consumo)
    Implements IClasse_Dados_Busca_Simples

    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For, Contas_Consumo)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Controlador_Itens As New Classe_Contas_Consumo_Itens

    Private _Controlador_Filtro As Classe_Configuracoes_Filtros_Contas_Consumo

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The filters of the search, kept per user (read on first use).</summary>
    Public ReadOnly Property Controlador_Filtro As Classe_Configuracoes_Filtros_Contas_Consumo
        Get
            If _Controlador_Filtro Is Nothing Then _Controlador_Filtro = New Classe_Configuracoes_Filtros_Contas_Consumo(True)
            Return _Controlador_Filtro
        End Get
    End Property

    ''' <summary>The context of the bill being edited.</summary>
    Public ReadOnly Property Contexto As S9DbContext
        Get
            Return Contexto_Linha
        End Get
    End Property

    Public Overrides Property Linha As Contas_Consumo
        Get
            Return MyBase.Linha
        End Get
        Set(value As Contas_Consumo)
            MyBase.Linha = value
            If value Is Nothing Then Exit Property
            Detalhe_Cli_For.Valor_Salvar = value.Ordem_Cli_For
            Controlador_Itens.Carregar(value.Ordem)
        End Set
    End Property

    ''' <summary>A new bill of the current branch, entered today.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Data_Entrada = Date.Today
        If Ambiente.Filial_Atual.Instancia IsNot Nothing Then Linha.Ordem_Filial = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
        Linha = Linha
    End Sub

    ''' <summary>Reads the bill of number (Ordem) Valor_Localizar; False when there is none.</summary>
    Public Overloads Function Acha1(Valor_Localizar As Object) As Boolean
        If Valor_Localizar Is Nothing OrElse Not IsNumeric(Valor_Localizar) Then Return False
        Return Acha1(CLng(Valor_Localizar), Nothing, True)
    End Function

    ''' <summary>
    ''' Raises Campo_Obrigatorio_Branco for the first field the bill lacks (kind of consumption, supplier, note
    ''' number, class of consumption, document situation, issue and entry dates, total, consumed value) and
    ''' Campo_Incorreto when the entry is before the issue or the consumed value passes the total.
    ''' </summary>
    Public Sub Validar()
        If String.IsNullOrWhiteSpace(Linha.Tipo_Consumo) Then Throw New Campo_Obrigatorio_Branco("Tipo de Consumo")
        If Linha.Ordem_Cli_For = 0 Then Throw New Campo_Obrigatorio_Branco("Fornecedor")
        If String.IsNullOrWhiteSpace(Linha.NF_Numero) Then Throw New Campo_Obrigatorio_Branco("Nota Fiscal")
        If String.IsNullOrWhiteSpace(Linha.Classe_Documento) Then Throw New Campo_Obrigatorio_Branco("Classe de Consumo")
        If String.IsNullOrWhiteSpace(Linha.Situacao_Documento) Then Throw New Campo_Obrigatorio_Branco("Situação de Documento")
        If Not Linha.Data_Emissao.HasValue Then Throw New Campo_Obrigatorio_Branco("Emissão")
        If Not Linha.Data_Entrada.HasValue Then Throw New Campo_Obrigatorio_Branco("Entrada")
        If Linha.Valor_Nota <= 0 Then Throw New Campo_Obrigatorio_Branco("Total")
        If Linha.Valor_Consumido <= 0 Then Throw New Campo_Obrigatorio_Branco("Consumido")
        If Linha.Data_Entrada.Value.Date < Linha.Data_Emissao.Value.Date Then Throw New Campo_Incorreto("Entrada", "A entrada não pode ser anterior à emissão.")
        If Linha.Valor_Consumido > Linha.Valor_Nota Then Throw New Campo_Incorreto("Consumido", "O valor consumido não pode passar do total da nota.")
        If Not String.IsNullOrWhiteSpace(Linha.Sub_Serie) AndAlso String.IsNullOrWhiteSpace(Linha.Serie) Then
            Throw New Campo_Incorreto("Subserie", "Informe a série antes da subsérie.")
        End If
    End Sub

    ''' <summary>Checks the bill (Validar) and writes it.</summary>
    Public Overrides Sub Gravar_Linha()
        Linha.Ordem_Cli_For = CInt(Val(If(Detalhe_Cli_For.Valor_Salvar, 0)))
        Validar()
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>Deletes the bill with its items.</summary>
    Public Overrides Sub Apagar_Linha()
        If Linha IsNot Nothing AndAlso Linha.Ordem <> 0 Then
            Dim Ordem_Conta = Linha.Ordem
            Dim Itens = Contexto_Linha.Set(Of Contas_Consumo_Itens)()
            Itens.RemoveRange(Itens.Where(Function(I) I.Ordem_Conta_Consumo = Ordem_Conta).ToList())
        End If
        MyBase.Apagar_Linha()
    End Sub

    ''' <summary>
    ''' Lists the bills within the filters whose note number is Texto or whose supplier's name contains it (all of
    ''' them for an empty text), the latest issued first.
    ''' </summary>
    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        Executa_Pesquisa(Filtrar(Contexto_Lista, Texto), 1)
    End Sub

    Private Function Filtrar(Contexto_Pesquisa As S9DbContext, Texto As String) As IQueryable(Of Contas_Consumo_Detalhe)
        Dim Busca = If(Texto, "").Trim()
        Return Controlador_Filtro.Aplicar(Contexto_Pesquisa.Set(Of Contas_Consumo_Detalhe)()).
            Where(Function(C) Busca = "" OrElse C.NF_Numero = Busca OrElse C.Nome_Fornecedor.Contains(Busca)).
            OrderByDescending(Function(C) C.Data_Emissao).ThenByDescending(Function(C) C.Ordem)
    End Function

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Return Filtrar(Contexto_Pesquisa, "")
    End Function

End Class
