Imports System.Threading.Tasks
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>The FCI numbers (import content sheets) of the products (table Prod_Serv_FCI), with the imported share each states.</summary>
Public Class Classe_Prod_Serv_FCI
    Inherits S9Classe_Dados(Of Prod_Serv_FCI)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The product whose FCI are searched (the movement item's product).</summary>
    Public Property Ordem_Prod_Serv As Integer

    ''' <summary>Why the last save of the FCI maintenance failed; empty when it went well.</summary>
    Public Property Mensagem_Erro As String = ""

    ''' <summary>
    ''' Searches into Lista the FCI of the product (Do_Produto; else of every product), those without a number too when
    ''' Incluir_Sem_Numero, newest first, and returns them; Novo_Contexto reads them in a fresh context (values changed elsewhere show).
    ''' </summary>
    Public Function Pesquisar(Do_Produto As Boolean, Incluir_Sem_Numero As Boolean, Novo_Contexto As Boolean) As Task(Of List(Of Prod_Serv_FCIBase))
        Dim Produto As Integer = Ordem_Prod_Serv
        Return Task.Run(Function()
                            Dim Contexto = If(Novo_Contexto, S9DbContext.Conectar(Conexao, Caminho_ArqID), Contexto_Lista)
                            Dim Consulta = Contexto.Set(Of Prod_Serv_FCI)().Where(Function(F) (Not Do_Produto OrElse F.Ordem_Prod_Serv = Produto) AndAlso
                                                                                             (Incluir_Sem_Numero OrElse F.FCI <> "")).
                                OrderByDescending(Function(F) F.Data).ThenByDescending(Function(F) F.Ordem)
                            Executa_Pesquisa(Consulta, 1)
                            Return Lista.OfType(Of Prod_Serv_FCIBase)().ToList()
                        End Function)
    End Function

    ''' <summary>Reads the most recent FCI of the product into Linha (the detail the item shows).</summary>
    Public Sub Pesquisar_Detalhe(Ordem_Prod_Serv As Integer, Novo_Contexto As Boolean)
        Me.Ordem_Prod_Serv = Ordem_Prod_Serv
        If Not Acha1_FCI_Recente(Ordem_Prod_Serv, Novo_Contexto) Then Linha = Nothing
    End Sub

    ''' <summary>Reads the product's most recent FCI into Linha; False when the product has none.</summary>
    Public Function Acha1_FCI_Recente(Ordem_Prod_Serv As Integer, Optional Novo_Contexto As Boolean = True) As Boolean
        Dim Ordem As Integer
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Ordem = Contexto.Set(Of Prod_Serv_FCI)().Where(Function(F) F.Ordem_Prod_Serv = Ordem_Prod_Serv AndAlso F.FCI <> "").
                        OrderByDescending(Function(F) F.Data).ThenByDescending(Function(F) F.Ordem).Select(Function(F) F.Ordem).FirstOrDefault()
        End Using
        Return Ordem <> 0 AndAlso Acha1(CLng(Ordem), Nothing, Novo_Contexto)
    End Function

End Class
