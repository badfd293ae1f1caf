Imports System.Data.Entity
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes
Imports S9_Utilitarios_Dados

''' <summary>
''' Controller of the messages by city or state (table Mensagem_Cidade_Estado): the text a branch
''' prints or shows (Tipo_Exibicao) for the documents of a destination city (Tipo C) or state
''' (Tipo E). A branch, kind of display, type, state and city (the header) have one message.
''' </summary>
Public Class Classe_Mensagem_Cidade_Estado
    Inherits S9Classe_Dados(Of Mensagem_Cidade_Estado)
    Implements IClasse_Dados_Busca_Simples

    Private _Texto_Pesquisa As String = ""

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The branch of the message.</summary>
    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Tipo = "C"
        Detalhe_Filial.Valor_Salvar = Ambiente.Filial_Atual.Instancia.Ordem
    End Sub

    Public Overrides Property Linha As Mensagem_Cidade_Estado
        Get
            Return MyBase.Linha
        End Get
        Set(value As Mensagem_Cidade_Estado)
            MyBase.Linha = value
            If value IsNot Nothing AndAlso value.Ordem <> 0 Then Detalhe_Filial.Valor_Salvar = value.Ordem_Filial
        End Set
    End Property

    ''' <summary>Lists the messages whose city, state or text holds the text.</summary>
    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        _Texto_Pesquisa = If(Texto, "").Trim()
        MyBase.Pesquisar()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Texto = _Texto_Pesquisa
        Dim Consulta As IQueryable(Of Mensagem_Cidade_Estado) = Contexto_Pesquisa.Set(Of Mensagem_Cidade_Estado)()
        If Texto <> "" Then Consulta = Consulta.Where(Function(M) M.Cidade.Contains(Texto) OrElse M.Estado = Texto OrElse M.Mensagem.Contains(Texto))
        Return Consulta.OrderBy(Function(M) M.Estado).ThenBy(Function(M) M.Cidade).ThenBy(Function(M) M.Ordem)
    End Function

    ''' <summary>The condition of the rows with the header of the current row (branch, display, type, state, city).</summary>
    Private Function Mesmo_Cabecalho() As Linq.Expressions.Expression(Of Func(Of Mensagem_Cidade_Estado, Boolean))
        Dim Filial = CInt(If(Detalhe_Filial.Valor_Salvar, 0))
        Dim Exibicao = If(Linha.Tipo_Exibicao, "")
        Dim Tipo = If(Linha.Tipo, "")
        Dim Estado = If(Linha.Estado, "")
        Dim Cidade = If(Tipo = "E", "", If(Linha.Cidade, ""))
        Return Function(M) M.Ordem_Filial = Filial AndAlso M.Tipo_Exibicao = Exibicao AndAlso M.Tipo = Tipo AndAlso M.Estado = Estado AndAlso (Tipo = "E" OrElse M.Cidade = Cidade)
    End Function

    ''' <summary>
    ''' Reads the message registered with the header typed in the current row. Returns False, keeping
    ''' the row as it is, when there is none; Novo_Contexto drops unsaved changes of the row read.
    ''' </summary>
    Public Function Acha1_Mensagem_Pela_Cabecalho(Optional Novo_Contexto As Boolean = True) As Boolean
        If Linha Is Nothing Then Return False
        Dim Condicao = Mesmo_Cabecalho()
        Dim Ordem As Integer
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Ordem = Contexto.Set(Of Mensagem_Cidade_Estado)().AsNoTracking().Where(Condicao).Select(Function(M) M.Ordem).FirstOrDefault()
        End Using
        If Ordem = 0 Then Return False
        If Ordem = Linha.Ordem Then Return True
        Return Acha1(Ordem, Nothing, Novo_Contexto)
    End Function

    ''' <summary>True when another message than the current row has its header.</summary>
    Public Function Pesquisa_Mensagem_Pela_Linha() As Boolean
        If Linha Is Nothing Then Return False
        Dim Condicao = Mesmo_Cabecalho()
        Dim Ordem_Atual = Linha.Ordem
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Contexto.Set(Of Mensagem_Cidade_Estado)().AsNoTracking().Where(Condicao).Any(Function(M) M.Ordem <> Ordem_Atual)
        End Using
    End Function

    ''' <summary>Writes the message after Validar, for the branch chosen.</summary>
    Public Overrides Sub Gravar_Linha()
        Linha.Ordem_Filial = CInt(If(Detalhe_Filial.Valor_Salvar, 0))
        If Linha.Tipo = "E" Then Linha.Cidade = ""
        Validar(Linha)
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>
    ''' Branch, type, state, city (for a city message) and text are required (Campo_Obrigatorio_Branco
    ''' named "Filial", "Tipo", "Estado", "Cidade", "Mensagem").
    ''' </summary>
    Public Shared Sub Validar(Mensagem As Mensagem_Cidade_Estado)
        If Mensagem.Ordem_Filial = 0 Then Throw New Validacao.Campo_Obrigatorio_Branco("Filial")
        If String.IsNullOrWhiteSpace(Mensagem.Tipo) Then Throw New Validacao.Campo_Obrigatorio_Branco("Tipo")
        If String.IsNullOrWhiteSpace(Mensagem.Estado) Then Throw New Validacao.Campo_Obrigatorio_Branco("Estado")
        If Mensagem.Tipo <> "E" AndAlso String.IsNullOrWhiteSpace(Mensagem.Cidade) Then Throw New Validacao.Campo_Obrigatorio_Branco("Cidade")
        If String.IsNullOrWhiteSpace(Mensagem.Mensagem) Then Throw New Validacao.Campo_Obrigatorio_Branco("Mensagem")
    End Sub

End Class
