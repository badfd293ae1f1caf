Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The system's log entries (Log_Geral) of the current branch, newest first, read page by page (the system tab of
''' the notices board).
''' </summary>
Public Class Classe_Log
    Inherits S9Classe_Dados(Of Log_Geral)
    Implements IClasse_Aviso

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Filial = Ordem_Filial_Atual()
        Return Contexto_Pesquisa.Set(Of Log_Geral)().Where(Function(L) L.Ordem_Filial = Filial).OrderByDescending(Function(L) L.Data_Hora)
    End Function

    ''' <summary>Reads the first page of Quantidade entries; Atualizar reads them again from the database.</summary>
    Public Overloads Sub Pesquisar(Quantidade As Integer, Atualizar As Boolean)
        Qtde_Por_Pagina = Quantidade
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, Atualizar, True)
    End Sub

    Public Function Atualizar_Aviso() As Task Implements IClasse_Aviso.Atualizar_Aviso
        Return Task.Run(Sub() Pesquisar(If(Qtde_Por_Pagina > 0, Qtde_Por_Pagina, 12), True))
    End Function

    Public ReadOnly Property Quantidade_Aviso As Integer Implements IClasse_Aviso.Quantidade_Aviso
        Get
            Return If(Lista Is Nothing, 0, Lista.Count)
        End Get
    End Property

End Class
