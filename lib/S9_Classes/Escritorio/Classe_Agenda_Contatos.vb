Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>The people to talk to of an agenda entry (table Agenda_Contatos), by name.</summary>
Public Class Classe_Agenda_Contatos
    Inherits S9Classe_Dados(Of Agenda_Contatos)

    Private _Ordem_Agenda As Integer

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>Lists the people of the entry.</summary>
    Public Overloads Sub Pesquisar(Ordem_Agenda As Integer)
        _Ordem_Agenda = Ordem_Agenda
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, Atualizar:=True)
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Ordem_Agenda = _Ordem_Agenda
        Return Contexto_Pesquisa.Set(Of Agenda_Contatos)().Where(Function(C) C.Ordem_Agenda = Ordem_Agenda).OrderBy(Function(C) C.Nome_Contato)
    End Function

    ''' <summary>A new person of the entry.</summary>
    Public Overloads Sub Nova_Linha(Ordem_Agenda As Integer)
        MyBase.Nova_Linha()
        Linha.Ordem_Agenda = Ordem_Agenda
    End Sub

    ''' <summary>Saves the person; the name is required and the entry must be saved first.</summary>
    Public Overrides Sub Gravar_Linha()
        If String.IsNullOrWhiteSpace(Linha.Nome_Contato) Then Throw New Campo_Obrigatorio_Branco("Nome")
        If Linha.Ordem_Agenda = 0 Then Throw New Campo_Incorreto("Agenda", "Grave o item da agenda antes de seus contatos.")
        MyBase.Gravar_Linha()
    End Sub

End Class
