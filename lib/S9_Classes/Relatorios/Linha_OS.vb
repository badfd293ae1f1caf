Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' A service order as the reports by customer and by technician list it: its number, opening date (the movement's),
''' customer, technician (the first its services carry), item (its registered product's name, or the name typed), general kind, closed mark, delivery date (its finalization: no other date is kept
''' when an order ends) and total.
''' </summary>
Public Class Linha_OS

    Public Property Numero As String
    Public Property Data As Date?
    Public Property Cliente As String
    Public Property Tecnico As String
    Public Property Item As String
    Public Property Tipo As String
    Public Property Fechada As Boolean
    Public Property Entregue_Data As Date?
    Public Property Total As Decimal

    Public ReadOnly Property Situacao As String
        Get
            Return If(Entregue_Data.HasValue, "Entregue", If(Fechada, "Fechada", "Em Aberto"))
        End Get
    End Property

    ''' <summary>The situations the help names: opened in the period (A), still open (E), open with a technician (T), finalized (F).</summary>
    Public Shared Sub Adiciona_Situacao(Lista As ICollection(Of Enum_Combo))
        Lista.Clear()
        Lista.Add(New Enum_Combo("A", "A", "Abertas", Nothing))
        Lista.Add(New Enum_Combo("E", "E", "Em Aberto", Nothing))
        Lista.Add(New Enum_Combo("T", "T", "Em Aberto com Técnico", Nothing))
        Lista.Add(New Enum_Combo("F", "F", "Finalizadas", Nothing))
    End Sub

    ''' <summary>The general kinds the orders hold (Todos first: any).</summary>
    Public Shared Sub Adiciona_Tipo_OS(Lista As ICollection(Of Enum_Combo))
        Lista.Clear()
        Lista.Add(New Enum_Combo(Nothing, "", "Todos", Nothing))
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            For Each Tipo_Geral In Contexto.Set(Of Movimento_Ordem_Servico)().Where(Function(O) O.Tipo_Geral <> "").Select(Function(O) O.Tipo_Geral).Distinct().OrderBy(Function(T) T).ToList()
                Lista.Add(New Enum_Combo(Tipo_Geral, Tipo_Geral, Tipo_Geral, Nothing))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' The orders of the situation (Nothing or A: all) and general kind (Nothing: any) whose finalization falls in the
    ''' period given (none: any).
    ''' </summary>
    Public Shared Function Filtrar(Linhas As IEnumerable(Of Linha_OS), Situacao As String, Tipo As String, Conclusao_Inicial As Date?, Conclusao_Final As Date?) As List(Of Linha_OS)
        Return Linhas.Where(Function(L) (Tipo Is Nothing OrElse L.Tipo = Tipo) AndAlso (Situacao <> "E" OrElse Not L.Fechada) AndAlso (Situacao <> "T" OrElse (Not L.Fechada AndAlso L.Tecnico <> "")) AndAlso
                                        (Situacao <> "F" OrElse L.Fechada) AndAlso
                                        (Not Conclusao_Inicial.HasValue OrElse (L.Entregue_Data.HasValue AndAlso L.Entregue_Data.Value.Date >= Conclusao_Inicial.Value.Date AndAlso L.Entregue_Data.Value.Date <= Conclusao_Final.Value.Date))).ToList()
    End Function

    ''' <summary>The service orders (movement not deleted) of the branch, customer and technician chosen (0: any) opened in the period.</summary>
    Friend Shared Function Ler(Filial As Integer, Data_Inicial As Date, Data_Final As Date, Cliente As Integer, Tecnico As Integer) As List(Of Linha_OS)
        Dim Inicio = Data_Inicial.Date, Fim = Data_Final.Date.AddDays(1)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Produtos = Contexto.Set(Of Prod_Serv)()
            Dim Servicos = From I In Contexto.Set(Of View_Movimento_Prod_Serv)() Join P In Produtos On I.Ordem_Prod_Serv Equals CType(P.Ordem, Integer?)
                           Where Not I.Linha_Excluida AndAlso P.Tipo = "V" AndAlso I.Ordem_Vendedor <> 0 Select I
            Dim Funcionarios = Contexto.Set(Of Funcionarios)()
            Dim Lidas = (From O In Contexto.Set(Of Movimento_Ordem_Servico)().AsNoTracking()
                         Join M In Contexto.Set(Of Movimento)() On O.Ordem_Movimento Equals M.Ordem
                         Join C In Contexto.Set(Of Cli_For)() On M.Ordem_Cli_For Equals C.Ordem
                         Let Ordem_Tecnico = Servicos.Where(Function(I) I.Ordem_Movimento = M.Ordem AndAlso (Tecnico = 0 OrElse I.Ordem_Vendedor = Tecnico)).
                                                      OrderBy(Function(I) I.Numero_Linha).Select(Function(I) I.Ordem_Vendedor).FirstOrDefault()
                         Where Not M.Apagado AndAlso (Filial = 0 OrElse M.Ordem_Filial = Filial) AndAlso
                               M.Data >= Inicio AndAlso M.Data < Fim AndAlso (Cliente = 0 OrElse M.Ordem_Cli_For = Cliente) AndAlso
                               (Tecnico = 0 OrElse Ordem_Tecnico = Tecnico)
                         Select O.Numero, M.Data, C.Codigo, C.Nome, O.Nome_Prod_Serv, O.Tipo_Geral, O.Fechada, O.Entregue_Data, M.Preco_Total_Com_Desconto_Somado,
                                Nome_Produto = Produtos.Where(Function(P) P.Ordem = O.Ordem_Prod_Serv.Value).Select(Function(P) P.Nome).FirstOrDefault(),
                                Nome_Tecnico = Funcionarios.Where(Function(F) F.Ordem = Ordem_Tecnico).Select(Function(F) F.Nome).FirstOrDefault()).ToList()
            Return Lidas.Select(Function(L) New Linha_OS With {
                .Numero = L.Numero, .Data = L.Data, .Cliente = L.Codigo & " - " & L.Nome, .Tecnico = If(L.Nome_Tecnico, ""), .Item = If(L.Nome_Produto, L.Nome_Prod_Serv), .Tipo = L.Tipo_Geral,
                .Fechada = L.Fechada, .Entregue_Data = L.Entregue_Data, .Total = L.Preco_Total_Com_Desconto_Somado}).
                OrderBy(Function(L) L.Data).ThenBy(Function(L) L.Numero).ToList()
        End Using
    End Function

End Class
