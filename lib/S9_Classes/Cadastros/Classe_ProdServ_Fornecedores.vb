Imports System.Collections.ObjectModel
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The suppliers of a product (Prod_Serv_Fornecedores rows of Ordem_Prod_Serv), the suppliers tab of the product register:
''' Lista_Fornecedores shows them; suppliers added or removed there are written with the product (Gravar).
''' </summary>
Public Class Classe_ProdServ_Fornecedores

    Public Sub New(Ordem_Prod_Serv As Integer)
        Me.Ordem_Prod_Serv = Ordem_Prod_Serv
        If Ordem_Prod_Serv = 0 Then Exit Sub
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Lidos = (From F In Contexto.Set(Of Prod_Serv_Fornecedores)()
                         Join C In Contexto.Set(Of Cli_For)() On F.Ordem_Cli_For Equals C.Ordem
                         Where F.Ordem_Prod_Serv = Ordem_Prod_Serv
                         Order By C.Nome
                         Select New With {C.Ordem, C.Codigo, C.Nome, C.Fone_1, C.Fone_2}).ToList()
            For Each Lido In Lidos
                Dim Codigo As Long
                Long.TryParse(Lido.Codigo, Codigo)
                Lista_Fornecedores.Add(New Fornec_Prod_Tela With {.Ordem_Fornecedor = Lido.Ordem, .Codigo_Fornecedor = Codigo, .Nome_Fornecedor = Lido.Nome, .Fone1 = Lido.Fone_1, .Fone2 = Lido.Fone_2})
            Next
        End Using
    End Sub

    Public Property Ordem_Prod_Serv As Integer

    Public ReadOnly Property Lista_Fornecedores As New ObservableCollection(Of Fornec_Prod_Tela)

    ''' <summary>Adds a supplier to the product; one already listed is refused.</summary>
    Public Sub Adiciona_Fornecedor(Ordem_Fornecedor As Integer, Codigo_Fornecedor As Long, Nome_Fornecedor As String, Fone1 As String, Fone2 As String)
        If Lista_Fornecedores.Any(Function(F) F.Ordem_Fornecedor = Ordem_Fornecedor) Then
            Throw New Campo_Incorreto("Fornecedor", "O fornecedor " & Codigo_Fornecedor & " - " & Nome_Fornecedor & " já está na lista.")
        End If
        Lista_Fornecedores.Add(New Fornec_Prod_Tela With {.Ordem_Fornecedor = Ordem_Fornecedor, .Codigo_Fornecedor = Codigo_Fornecedor, .Nome_Fornecedor = Nome_Fornecedor, .Fone1 = Fone1, .Fone2 = Fone2})
    End Sub

    Public Sub Remove_Fornecedor(Item As Fornec_Prod_Tela)
        Lista_Fornecedores.Remove(Item)
    End Sub

    ''' <summary>Writes the product's suppliers as listed: those taken out are deleted, those added inserted.</summary>
    Public Sub Gravar(Ordem_Prod_Serv As Integer)
        Me.Ordem_Prod_Serv = Ordem_Prod_Serv
        Dim Listados = Lista_Fornecedores.Select(Function(F) F.Ordem_Fornecedor).Distinct().ToList()
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Gravados = Contexto.Set(Of Prod_Serv_Fornecedores)().Where(Function(F) F.Ordem_Prod_Serv = Ordem_Prod_Serv).ToList()
            Contexto.Set(Of Prod_Serv_Fornecedores)().RemoveRange(Gravados.Where(Function(F) Not Listados.Contains(F.Ordem_Cli_For)).ToList())
            For Each Fornecedor In Listados.Where(Function(O) Not Gravados.Any(Function(F) F.Ordem_Cli_For = O))
                Contexto.Set(Of Prod_Serv_Fornecedores)().Add(New Prod_Serv_Fornecedores With {.Ordem_Prod_Serv = Ordem_Prod_Serv, .Ordem_Cli_For = Fornecedor})
            Next
            Contexto.SaveChanges()
        End Using
    End Sub

End Class
