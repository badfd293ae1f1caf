Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' A service given in a service order, as the service order reports list it: the order's number and date, its
''' customer and technician (the service's own), the service with its quantity and total, and whether it was concluded (the item's
''' Servico_Concluido, which the order's maintenance screen turns on and off).
''' </summary>
Public Class Linha_OS_Servico

    Public Property Numero As String
    Public Property Data As Date?
    Public Property Cliente As String
    Public Property Tecnico As String
    Public Property Servico As String
    Public Property Quantidade As Decimal
    Public Property Total As Decimal
    Public Property Concluido As Boolean

    Public ReadOnly Property Situacao As String
        Get
            Return If(Concluido, "Concluído", "Não Concluído")
        End Get
    End Property

    ''' <summary>
    ''' The services (items of kind V, not deleted) of the service orders of the branch whose movement (not deleted)
    ''' falls in the period, of the customer, service and technician chosen (0: any).
    ''' </summary>
    Friend Shared Function Ler(Filial As Integer, Data_Inicial As Date, Data_Final As Date, Cliente As Integer, Servico As Integer, Tecnico As Integer) As List(Of Linha_OS_Servico)
        Dim Inicio = Data_Inicial.Date, Fim = Data_Final.Date.AddDays(1)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Funcionarios = Contexto.Set(Of Funcionarios)()
            Dim Lidas = (From O In Contexto.Set(Of Movimento_Ordem_Servico)().AsNoTracking()
                         Join M In Contexto.Set(Of Movimento)() On O.Ordem_Movimento Equals M.Ordem
                         Join I In Contexto.Set(Of View_Movimento_Prod_Serv)() On I.Ordem_Movimento Equals M.Ordem
                         Join P In Contexto.Set(Of Prod_Serv)() On I.Ordem_Prod_Serv Equals CType(P.Ordem, Integer?)
                         Join C In Contexto.Set(Of Cli_For)() On M.Ordem_Cli_For Equals C.Ordem
                         Let Ordem_Tecnico = I.Ordem_Vendedor
                         Where Not M.Apagado AndAlso Not I.Linha_Excluida AndAlso P.Tipo = "V" AndAlso
                               M.Ordem_Filial = Filial AndAlso M.Data >= Inicio AndAlso M.Data < Fim AndAlso
                               (Cliente = 0 OrElse M.Ordem_Cli_For = Cliente) AndAlso (Servico = 0 OrElse P.Ordem = Servico) AndAlso
                               (Tecnico = 0 OrElse Ordem_Tecnico = Tecnico)
                         Select O.Numero, M.Data, Codigo_Cliente = C.Codigo, Nome_Cliente = C.Nome, P.Codigo, P.Nome, I.Quantidade, I.Preco_Total_Com_Desconto,
                                I.Servico_Concluido, Nome_Tecnico = Funcionarios.Where(Function(F) F.Ordem = Ordem_Tecnico).Select(Function(F) F.Nome).FirstOrDefault()).ToList()
            Return Lidas.Select(Function(L) New Linha_OS_Servico With {
                .Numero = L.Numero, .Data = L.Data, .Cliente = L.Codigo_Cliente & " - " & L.Nome_Cliente, .Tecnico = If(L.Nome_Tecnico, ""),
                .Servico = L.Codigo & " - " & L.Nome, .Quantidade = L.Quantidade, .Total = L.Preco_Total_Com_Desconto, .Concluido = L.Servico_Concluido}).
                OrderBy(Function(L) L.Data).ThenBy(Function(L) L.Numero).ToList()
        End Using
    End Function

End Class
