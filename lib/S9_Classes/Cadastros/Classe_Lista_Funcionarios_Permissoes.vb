Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The employees the permissions of the employees register are copied to: Lista holds every employee; Lista_Filtrada
''' gives the one of key Ordem (an empty entry when there is none). Gravar writes, for each employee that received
''' permissions, those permissions in place of his own.
''' </summary>
Public Class Classe_Lista_Funcionarios_Permissoes

    Private ReadOnly _Por_Ordem As New Dictionary(Of Integer, Funcionario_Permissoes)

    ''' <summary>Reads the employees.</summary>
    Public Sub New()
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            For Each Funcionario In Contexto.Set(Of Funcionarios)().AsNoTracking().OrderBy(Function(F) F.Ordem).ToList()
                Dim Item As New Funcionario_Permissoes With {.Linha = Funcionario}
                Lista.Add(Item)
                _Por_Ordem(Funcionario.Ordem) = Item
            Next
        End Using
    End Sub

    Public ReadOnly Property Lista As New List(Of Funcionario_Permissoes)

    ''' <summary>The employee of key Ordem.</summary>
    Public ReadOnly Property Lista_Filtrada(Ordem As Integer) As Funcionario_Permissoes
        Get
            If Not _Por_Ordem.ContainsKey(Ordem) Then _Por_Ordem(Ordem) = New Funcionario_Permissoes
            Return _Por_Ordem(Ordem)
        End Get
    End Property

    ''' <summary>Writes the permissions given to the stored employees, in place of theirs.</summary>
    Public Sub Gravar()
        Dim Destinos = _Por_Ordem.Values.Where(Function(I) I.Permissoes IsNot Nothing AndAlso I.Linha IsNot Nothing AndAlso I.Linha.Ordem > 0).ToList()
        If Destinos.Count = 0 Then Exit Sub
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Tabela = Contexto.Set(Of Funcionarios_Conf)()
            For Each Destino In Destinos
                Dim Ordem = Destino.Linha.Ordem
                Tabela.RemoveRange(Tabela.Where(Function(C) C.Ordem_Funcionario = Ordem).ToList())
                For Each Permissao In Destino.Permissoes
                    Dim Copia = Permissao.Conversao_Classe()
                    Copia.Ordem_Funcionario = Ordem
                    Tabela.Add(Copia)
                Next
            Next
            Contexto.SaveChanges()
        End Using
        For Each Destino In Destinos
            Destino.Permissoes = Nothing
        Next
    End Sub

End Class
