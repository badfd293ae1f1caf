Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The kinds of service order (table Configuracoes_Ordem_Servico_Tipos), listed, added, edited and removed on the
''' service order settings screen. Titulo is the title of the add/edit panel.
''' </summary>
Public Class Classe_Configuracoes_Gerais_Ordem_Servico_Tipos
    Inherits S9Classe_Dados(Of Configuracoes_Ordem_Servico_Tipos)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public Property Titulo As String = ""

    Public Sub Configura_Titulo_Tipo(Titulo As String)
        Me.Titulo = Titulo
        Envia_Propriedade_Alterada("Titulo")
    End Sub

    ''' <summary>Writes the kind; one without a name is refused (Campo_Obrigatorio_Branco "Nome").</summary>
    Public Overrides Sub Gravar_Linha()
        If Linha IsNot Nothing AndAlso String.IsNullOrWhiteSpace(Linha.Nome_Tipo) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Nome")
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>Deletes the rows from the database and from the list.</summary>
    Public Sub Remover_Lista(Itens As IEnumerable(Of Configuracoes_Ordem_Servico_Tipos))
        Dim Remover = Itens.ToList
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            For Each Item In Remover
                Dim Ordem = Item.Ordem
                Dim Gravado = Contexto.Set(Of Configuracoes_Ordem_Servico_Tipos)().FirstOrDefault(Function(C) C.Ordem = Ordem)
                If Gravado IsNot Nothing Then Contexto.Set(Of Configuracoes_Ordem_Servico_Tipos)().Remove(Gravado)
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
