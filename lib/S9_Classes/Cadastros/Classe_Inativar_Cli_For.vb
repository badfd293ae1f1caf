Imports System.Collections.ObjectModel
Imports System.Data.Entity
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The routine that inactivates customers/suppliers in bulk: Busca_Clientes_Inativos lists the
''' active ones of the chosen types (and branch) whose last movement (at the chosen branch) is
''' older than Data_Ultima_Compra, or who never had one; Inativa_Clientes inactivates those left
''' in Lista_Clientes.
''' </summary>
Public Class Classe_Inativar_Cli_For
    Inherits S9Classe_Dados(Of Cli_For)

    Private _Lista_Clientes As New ObservableCollection(Of Classe_Inativar_Cli_For_Linhas)
    Private _Data_Ultima_Compra As Date?
    Private _Quantidade_Registros As Integer = 100

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Detalhe_Filial_Cliente = New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
        Detalhe_Filial_Compra = New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
        Inicializar_Limpar_Filtros()
    End Sub

    ''' <summary>Only customers of this branch (none: of every branch).</summary>
    Public ReadOnly Property Detalhe_Filial_Cliente As Detalhes_Sub_Tabela(Of Filiais)
    ''' <summary>Only the movements of this branch count as purchases (none: of every branch).</summary>
    Public ReadOnly Property Detalhe_Filial_Compra As Detalhes_Sub_Tabela(Of Filiais)

    Public Property Tipo_Cliente As Boolean
    Public Property Tipo_Fornecedor As Boolean
    Public Property Tipo_Comissionado As Boolean
    Public Property Tipo_Revendedor As Boolean
    Public Property Tipo_Outros As Boolean
    Public Property Tipo_Transportadora As Boolean

    ''' <summary>Customers whose last purchase is before this date (none: only those who never bought).</summary>
    Public Property Data_Ultima_Compra As Date?
        Get
            Return _Data_Ultima_Compra
        End Get
        Set(value As Date?)
            SetProperty(_Data_Ultima_Compra, value)
        End Set
    End Property

    ''' <summary>The greatest number of customers a search lists (Quantidades).</summary>
    Public Property Quantidade_Registros As Integer
        Get
            Return _Quantidade_Registros
        End Get
        Set(value As Integer)
            SetProperty(_Quantidade_Registros, value)
        End Set
    End Property

    Public ReadOnly Property Quantidades As Integer() = {50, 100, 500, 1000, 5000}

    Public Property Lista_Clientes As ObservableCollection(Of Classe_Inativar_Cli_For_Linhas)
        Get
            Return _Lista_Clientes
        End Get
        Set(value As ObservableCollection(Of Classe_Inativar_Cli_For_Linhas))
            SetProperty(_Lista_Clientes, value)
        End Set
    End Property

    ''' <summary>The Tipo letters of Cli_For chosen.</summary>
    Public Function Tipos_Selecionados() As List(Of String)
        Dim Tipos As New List(Of String)
        If Tipo_Cliente Then Tipos.Add("C")
        If Tipo_Fornecedor Then Tipos.Add("F")
        If Tipo_Comissionado Then Tipos.Add("S")
        If Tipo_Revendedor Then Tipos.Add("R")
        If Tipo_Outros Then Tipos.Add("O")
        If Tipo_Transportadora Then Tipos.Add("T")
        Return Tipos
    End Function

    ''' <summary>Back to the first filters: customers of every branch, no date, an empty list.</summary>
    Public Sub Inicializar_Limpar_Filtros()
        Tipo_Cliente = True
        Tipo_Fornecedor = False
        Tipo_Comissionado = False
        Tipo_Revendedor = False
        Tipo_Outros = False
        Tipo_Transportadora = False
        Data_Ultima_Compra = Nothing
        Quantidade_Registros = 100
        Detalhe_Filial_Cliente.Inicializar()
        Detalhe_Filial_Compra.Inicializar()
        Lista_Clientes = New ObservableCollection(Of Classe_Inativar_Cli_For_Linhas)
        Envia_Propriedade_Alterada("")
    End Sub

    ''' <summary>Fills Lista_Clientes (on another thread) with the customers the filters find.</summary>
    Public Function Busca_Clientes_Inativos() As Task
        Dim Tipos = Tipos_Selecionados()
        Dim Filial_Cliente = CInt(If(Detalhe_Filial_Cliente.Valor_Salvar, 0))
        Dim Filial_Compra = CInt(If(Detalhe_Filial_Compra.Valor_Salvar, 0))
        Dim Limite = Data_Ultima_Compra
        Dim Quantidade = Quantidade_Registros
        Return Task.Run(Sub()
                            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                                Dim Linhas = Buscar(Contexto.Set(Of Cli_For)(), Contexto.Set(Of Movimento)(), Tipos, Filial_Cliente, Filial_Compra, Limite, Quantidade)
                                Lista_Clientes = New ObservableCollection(Of Classe_Inativar_Cli_For_Linhas)(Linhas)
                            End Using
                        End Sub)
    End Function

    ''' <summary>
    ''' The active rows of Clientes of the Tipos (of the branch Filial_Cliente, 0: any) whose last
    ''' movement of Movimentos (at the branch Filial_Compra, 0: any) is before Limite, or who have
    ''' none, by name, at most Quantidade.
    ''' </summary>
    Public Shared Function Buscar(Clientes As IQueryable(Of Cli_For), Movimentos As IQueryable(Of Movimento), Tipos As List(Of String),
                                  Filial_Cliente As Integer, Filial_Compra As Integer, Limite As Date?, Quantidade As Integer) As List(Of Classe_Inativar_Cli_For_Linhas)
        Clientes = Clientes.Where(Function(C) Tipos.Contains(C.Tipo) AndAlso C.Status <> 0)
        If Filial_Cliente <> 0 Then Clientes = Clientes.Where(Function(C) C.Ordem_Filial = Filial_Cliente)
        If Filial_Compra <> 0 Then Movimentos = Movimentos.Where(Function(M) M.Ordem_Filial = Filial_Compra)

        Dim Com_Ultima = From C In Clientes
                         Select C.Ordem, C.Codigo, C.Nome, Ultima = Movimentos.Where(Function(M) M.Ordem_Cli_For = C.Ordem).Max(Function(M) M.Data)
        If Limite.HasValue Then
            Dim Dia = Limite.Value.Date
            Com_Ultima = Com_Ultima.Where(Function(C) C.Ultima Is Nothing OrElse C.Ultima < Dia)
        Else
            Com_Ultima = Com_Ultima.Where(Function(C) C.Ultima Is Nothing)
        End If

        Return Com_Ultima.OrderBy(Function(C) C.Nome).Take(Math.Max(Quantidade, 1)).ToList().
            Select(Function(C) New Classe_Inativar_Cli_For_Linhas With {.Ordem = C.Ordem, .Codigo = C.Codigo, .Nome = C.Nome, .Data_Ultima_Compra = C.Ultima}).ToList()
    End Function

    ''' <summary>Inactivates (Status 0) every customer left in Lista_Clientes, in one save, and empties the list.</summary>
    Public Sub Inativa_Clientes()
        If Lista_Clientes Is Nothing OrElse Lista_Clientes.Count = 0 Then Throw New InvalidOperationException("Nenhum cliente na lista para inativar.")
        Dim Ordens = Lista_Clientes.Select(Function(L) L.Ordem).ToList()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            For Each Cliente In Contexto.Set(Of Cli_For)().Where(Function(C) Ordens.Contains(C.Ordem)).ToList()
                Cliente.Status = 0
            Next
            Salvar(Contexto, False)
        End Using
        Lista_Clientes = New ObservableCollection(Of Classe_Inativar_Cli_For_Linhas)
    End Sub

End Class
