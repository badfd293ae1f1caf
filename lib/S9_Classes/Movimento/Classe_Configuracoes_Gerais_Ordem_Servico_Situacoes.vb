Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The situations (stages) an order goes through (table Configuracoes_Ordem_Servico_Situacoes), listed, added, edited and removed on the
''' service order settings screen. Titulo is the title of the add/edit panel.
''' </summary>
Public Class Classe_Configuracoes_Gerais_Ordem_Servico_Situacoes
    Inherits S9Classe_Dados(Of Configuracoes_Ordem_Servico_Situacoes)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public Property Titulo As String = ""

    ''' <summary>
    ''' Whether the situation being edited may be the concluding one: only one situation concludes
    ''' the orders.
    ''' </summary>
    Public ReadOnly Property Habilita_Concluido As Boolean
        Get
            Dim Atual = If(Linha Is Nothing, 0, Linha.Ordem)
            If Lista Is Nothing Then Return True
            Return Not Lista.Cast(Of Configuracoes_Ordem_Servico_Situacoes)().Any(Function(S) S.Ordem <> Atual AndAlso S.Concluida)
        End Get
    End Property

    Public Sub Configura_Titulo_Situacao(Titulo As String)
        Me.Titulo = Titulo
        Envia_Propriedade_Alterada("Titulo")
    End Sub

    ''' <summary>Writes the situation; one without a name is refused (Campo_Obrigatorio_Branco "Nome").</summary>
    Public Overrides Sub Gravar_Linha()
        If Linha IsNot Nothing AndAlso String.IsNullOrWhiteSpace(Linha.Nome_Situacao) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Nome")
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>Deletes the rows from the database and from the list.</summary>
    Public Sub Remover_Lista(Itens As IEnumerable(Of Configuracoes_Ordem_Servico_Situacoes))
        Dim Remover = Itens.ToList
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            For Each Item In Remover
                Dim Ordem = Item.Ordem
                Dim Gravado = Contexto.Set(Of Configuracoes_Ordem_Servico_Situacoes)().FirstOrDefault(Function(C) C.Ordem = Ordem)
                If Gravado IsNot Nothing Then Contexto.Set(Of Configuracoes_Ordem_Servico_Situacoes)().Remove(Gravado)
            Next
            Contexto.SaveChanges()
        End Using
        If Lista IsNot Nothing Then
            For Each Item In Remover
                If Lista.Contains(Item) Then Lista.Remove(Item)
            Next
        End If
        Envia_Propriedade_Alterada("Lista")
    End Sub

End Class
