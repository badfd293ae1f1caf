Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The people to talk to at a customer/supplier (name, phone, e-mail, role, birthday). Pesquisar
''' lists those of one register in a list whose added rows Gravar_Lista inserts and removed rows it
''' deletes; Nova_Linha and Gravar_Linha add or change one.
''' </summary>
Public Class Classe_Cli_For_Contatos
    Inherits S9Classe_Dados(Of Cli_For_Contatos)

    Private _Ordem_Cli_For As Integer

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>A new contact of the register.</summary>
    Public Overloads Sub Nova_Linha(Ordem_Cli_For As Integer)
        MyBase.Nova_Linha()
        Linha.Ordem_Cli_For = Ordem_Cli_For
    End Sub

    ''' <summary>Writes the contact; one without a name is refused (Campo_Obrigatorio_Branco "Nome", the field its screen marks).</summary>
    Public Overrides Sub Gravar_Linha()
        If Linha IsNot Nothing AndAlso String.IsNullOrWhiteSpace(Linha.Nome) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Nome")
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>Lists the contacts of the register by name (Atualizar: read again from the database).</summary>
    Public Overloads Sub Pesquisar(Ordem_Cli_For As Integer, Optional Atualizar As Boolean = False)
        _Ordem_Cli_For = Ordem_Cli_For
        If Atualizar Then
            Contexto_Lista.Dispose()
            Contexto_Lista = Nothing
        End If
        Dim Linhas = DirectCast(Monta_Query_Pro(Contexto_Lista), IQueryable(Of Cli_For_Contatos)).ToList()
        Inicia_Lista_Editavel()
        For Each Contato In Linhas
            Lista.Add(Contato)
        Next
        Envia_Propriedade_Alterada("Lista_Tem_Registros")
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Ordem = _Ordem_Cli_For
        Return Contexto_Pesquisa.Set(Of Cli_For_Contatos)().Where(Function(C) C.Ordem_Cli_For = Ordem).OrderBy(Function(C) C.Nome).ThenBy(Function(C) C.Ordem)
    End Function

End Class
