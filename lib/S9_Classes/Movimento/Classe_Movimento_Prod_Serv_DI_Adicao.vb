Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The additions of an import declaration (table View_Movimento_Prod_Serv_DI_Adicao): setting Ordem_DI reads them;
''' Gravar_Linha checks and writes the one being typed (the declaration must be written first).
''' </summary>
Public Class Classe_Movimento_Prod_Serv_DI_Adicao
    Inherits S9Classe_Dados(Of View_Movimento_Prod_Serv_DI_Adicao)

    Private _Ordem_DI As Integer

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The manufacturer of the goods of the addition.</summary>
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes, View_Movimento_Prod_Serv_DI_Adicao)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The declaration whose additions are read.</summary>
    Public Property Ordem_DI As Integer
        Get
            Return _Ordem_DI
        End Get
        Set(value As Integer)
            _Ordem_DI = value
            Pesquisar_DI()
        End Set
    End Property

    Public Overrides Property Linha As View_Movimento_Prod_Serv_DI_Adicao
        Get
            Return MyBase.Linha
        End Get
        Set(value As View_Movimento_Prod_Serv_DI_Adicao)
            MyBase.Linha = value
            If value IsNot Nothing Then Detalhe_Fabricante.Valor_Salvar = value.Ordem_Fabricante
        End Set
    End Property

    Private Sub Pesquisar_DI()
        Dim Ordem = _Ordem_DI
        Executa_Pesquisa(Contexto_Lista.Set(Of View_Movimento_Prod_Serv_DI_Adicao)().
                            Where(Function(A) A.Ordem_Movimento_Prod_Serv_DI = Ordem).OrderBy(Function(A) A.Numero_Adicao).ThenBy(Function(A) A.Numero_Sequencia), 0, True)
    End Sub

    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Ordem_Movimento_Prod_Serv_DI = _Ordem_DI
    End Sub

    ''' <summary>Checks an addition: its number, the item's sequence in it and the manufacturer.</summary>
    Public Shared Sub Validar(A As View_Movimento_Prod_Serv_DI_Adicao)
        If A.Numero_Adicao <= 0 Then Throw New Campo_Obrigatorio_Branco("Número", "Informe o número da adição.")
        If A.Numero_Sequencia <= 0 Then Throw New Campo_Obrigatorio_Branco("Sequencial do Item", "Informe o número sequencial do item na adição.")
        If A.Ordem_Fabricante = 0 Then Throw New Campo_Obrigatorio_Branco("Fabricante", "Informe o fabricante estrangeiro.")
    End Sub

    ''' <summary>Checks and writes the addition being typed with its manufacturer, then reads the declaration's additions again.</summary>
    Public Overrides Sub Gravar_Linha()
        If _Ordem_DI = 0 Then Throw New InvalidOperationException("Grave a declaração de importação antes de lançar suas adições.")
        Linha.Ordem_Movimento_Prod_Serv_DI = _Ordem_DI
        Linha.Ordem_Fabricante = CInt(Val(If(Detalhe_Fabricante.Valor_Salvar, 0)))
        Validar(Linha)
        Linha.Fabricantes_Codigo = CStr(Detalhe_Fabricante.Valor_Chave)
        Linha.Fabricantes_Nome = CStr(Detalhe_Fabricante.Valor_Detalhe)
        MyBase.Gravar_Linha()
        Pesquisar_DI()
    End Sub

    ''' <summary>Deletes the additions given.</summary>
    Public Sub Remover_DI_Adicao(Adicoes As IEnumerable(Of View_Movimento_Prod_Serv_DI_Adicao))
        Dim Chaves = Adicoes.Select(Function(A) A.Ordem).ToList()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Conjunto = Contexto.Set(Of View_Movimento_Prod_Serv_DI_Adicao)()
            Conjunto.RemoveRange(Conjunto.Where(Function(A) Chaves.Contains(A.Ordem)).ToList())
            Contexto.SaveChanges()
        End Using
        Pesquisar_DI()
    End Sub

End Class
