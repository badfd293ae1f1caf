Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The split of a cost centre among departments (rows View_Centro_Custo_Departamento of the centre): an editable
''' list in which a department added is inserted and one removed is deleted when the list is written. One department's
''' share of the centre's costs (Percentual) is edited as Linha (UC_Nova_Divisao_Custos_Departamento), the department
''' chosen in Detalhe_Departamento, and written at once: the shares of a centre add up to 100% at most.
''' </summary>
Public Class Classe_Centro_Custo_Departamento
    Inherits S9Classe_Dados(Of View_Centro_Custo_Departamento)

    ''' <summary>The department chosen is the share's (Linha.Ordem_Departamento) at once: the screen finds by it the share the department already has.</summary>
    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        AddHandler Detalhe_Departamento.Valor_SalvarChanged, Sub() If Linha IsNot Nothing Then Linha.Ordem_Departamento = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Departamento)
    End Sub

    ''' <summary>Reads the departments of cost centre Ordem_Centro_Custo (none for a centre not written yet).</summary>
    Public Overloads Sub Pesquisar(Ordem_Centro_Custo As Integer)
        Contexto_Lista = Nothing
        Dim Lidos As New List(Of View_Centro_Custo_Departamento)
        If Ordem_Centro_Custo <> 0 Then
            Lidos = Contexto_Lista.Set(Of View_Centro_Custo_Departamento)().Where(Function(D) D.Ordem_Centro_Custo = Ordem_Centro_Custo).ToList()
        End If
        Inicia_Lista_Editavel(GetType(View_Centro_Custo_Departamento))
        For Each Departamento In Lidos.OrderBy(Function(D) D.Nome_Departamento)
            Lista.Add(Departamento)
        Next
    End Sub

    Public ReadOnly Property Detalhe_Departamento As New Detalhes_Sub_Tabela(Of Departamentos, View_Centro_Custo_Departamento)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>A new share of the cost centre Ordem_Centro_Custo, with no department chosen.</summary>
    Public Overloads Sub Nova_Linha(Ordem_Centro_Custo As Integer)
        MyBase.Nova_Linha()
        Linha.Ordem_Centro_Custo = Ordem_Centro_Custo
        Detalhe_Departamento.Inicializar()
    End Sub

    ''' <summary>Whether the department chosen already has a share of the centre (another row than Linha).</summary>
    Public ReadOnly Property Departamento_JaExisteNaLista As Boolean
        Get
            Dim Departamento = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Departamento)
            If Linha Is Nothing OrElse Departamento = 0 Then Return False
            Dim Centro = Linha.Ordem_Centro_Custo, Ordem = Linha.Ordem
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Return Contexto.Set(Of View_Centro_Custo_Departamento)().Any(Function(D) D.Ordem_Centro_Custo = Centro AndAlso D.Ordem_Departamento = Departamento AndAlso D.Ordem <> Ordem)
            End Using
        End Get
    End Property

    ''' <summary>
    ''' Writes the share (Linha) of the department chosen: the centre (written first), department and a share above 0
    ''' and up to 100 are required, and the centre's shares, this one included, may not pass 100%.
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        Dim Departamento = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Departamento)
        If Linha Is Nothing OrElse Linha.Ordem_Centro_Custo = 0 Then Throw New Campo_Obrigatorio_Branco("Código Centro de Custo")
        If Departamento = 0 Then Throw New Campo_Obrigatorio_Branco("Departamento")
        If Linha.Percentual <= 0 Then Throw New Campo_Obrigatorio_Branco("Percentual")
        If Linha.Percentual > 100D Then Throw New Valor_Fora_Limites("Percentual", 0D, 100D, "O percentual deve estar entre 0 e 100.")
        Dim Centro = Linha.Ordem_Centro_Custo, Ordem = Linha.Ordem
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Outros = Contexto.Set(Of View_Centro_Custo_Departamento)().Where(Function(D) D.Ordem_Centro_Custo = Centro AndAlso D.Ordem <> Ordem).Select(Function(D) D.Percentual).ToList()
            If Outros.Sum() + Linha.Percentual > 100D Then Throw New Valor_Fora_Limites("Limite", 0D, 100D - Outros.Sum())
        End Using
        Linha.Ordem_Departamento = Departamento
        Linha.Codigo_Departamento = CStr(Detalhe_Departamento.Valor_Chave)
        Linha.Nome_Departamento = CStr(Detalhe_Departamento.Valor_Detalhe)
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>Takes out of the list the department row whose Ordem is Ordem (deleted when the list is written).</summary>
    Public Sub Remove_Departamento(Ordem As Integer)
        If Lista Is Nothing Then Exit Sub
        Dim Linha_Remover = Lista.Cast(Of View_Centro_Custo_Departamento)().FirstOrDefault(Function(D) D.Ordem = Ordem)
        If Linha_Remover IsNot Nothing Then Lista.Remove(Linha_Remover)
    End Sub

    ''' <summary>Ties the rows to cost centre Ordem_Centro_Custo and writes the list.</summary>
    Public Sub Gravar_Departamentos(Ordem_Centro_Custo As Integer)
        If Lista Is Nothing Then Exit Sub
        For Each Departamento As View_Centro_Custo_Departamento In Lista
            Departamento.Ordem_Centro_Custo = Ordem_Centro_Custo
        Next
        Gravar_Lista_Sync()
    End Sub

End Class
