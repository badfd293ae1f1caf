Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>The employees of a group (table Funcionarios_Grupos): Pesquisar lists the members of one group.</summary>
Public Class Classe_Funcionarios_Grupos
    Inherits S9Classe_Dados(Of Funcionarios_Grupos)

    Private _Ordem_Grupo As Integer

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Grupo = _Ordem_Grupo
        Return Contexto_Pesquisa.Set(Of Funcionarios_Grupos)().Where(Function(F) F.Ordem_Grupo = Grupo).OrderBy(Function(F) F.Ordem)
    End Function

    ''' <summary>Lists the members of the group Ordem_Grupo.</summary>
    Public Overloads Sub Pesquisar(Ordem_Grupo As Integer)
        _Ordem_Grupo = Ordem_Grupo
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, True, True, False, False, True)
    End Sub

End Class
