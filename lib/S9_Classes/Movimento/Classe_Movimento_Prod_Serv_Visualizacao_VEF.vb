Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The items of the branch's future-delivery sales (operation Entrega_Futura) still open between
''' two dates (Data_Inicial, Data_Final, typed in the screen as text): each with its quantity, its
''' total and the value of what is still to be delivered (Valor_Pendente).
''' </summary>
Public Class Classe_Movimento_Prod_Serv_Visualizacao_VEF
    Inherits BindableBase

    ''' <summary>A date typed as text in the screen (empty: not typed).</summary>
    Public Class Data_Texto
        Inherits BindableBase

        Private _Texto As String = ""
        Public Property Texto As String
            Get
                Return _Texto
            End Get
            Set(value As String)
                SetProperty(_Texto, If(value, ""))
            End Set
        End Property

        ''' <summary>The date typed, Nothing when empty or not a date.</summary>
        Public ReadOnly Property Valor As Date?
            Get
                Dim D As Date
                If Date.TryParse(_Texto, New Globalization.CultureInfo("pt-BR"), Globalization.DateTimeStyles.None, D) Then Return D.Date
                Return Nothing
            End Get
        End Property
    End Class

    ''' <summary>One item of a future-delivery sale.</summary>
    Public Class Item_VEF
        Public Property Ordem_Movimento As Integer
        Public Property Sequencia As Integer
        Public Property Data As Date?
        Public Property Codigo_Cli_For As String
        Public Property Nome_Cli_For As String
        Public Property Codigo_Prod_Serv As String
        Public Property Nome_Prod_Serv As String
        Public Property Quantidade As Decimal
        Public Property Quantidade_Entregue As Decimal
        Public Property Valor_Total As Decimal
        Public Property Valor_Pendente As Decimal
    End Class

    Public Event Busca_Concluida()

    Public Property Data_Inicial As New Data_Texto
    Public Property Data_Final As New Data_Texto

    Private _Lista As New ObservableCollection(Of Item_VEF)
    Public Property Lista As ObservableCollection(Of Item_VEF)
        Get
            Return _Lista
        End Get
        Set(value As ObservableCollection(Of Item_VEF))
            SetProperty(_Lista, value)
        End Set
    End Property

    ''' <summary>Lists the open future-delivery items of the period; Busca_Concluida tells the screen.</summary>
    Public Sub Pesquisar()
        Dim De = Data_Inicial.Valor
        Dim Ate = Data_Final.Valor
        If Not De.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial", "Informe a data inicial.")
        If Not Ate.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final", "Informe a data final.")
        If Ate.Value < De.Value Then Throw New Campo_Obrigatorio_Branco("Data", "A data inicial deve ser anterior ou igual à data final.")

        Dim Ordem_Filial = If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem))
        Dim Tipo_VEF = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Entrega_Futura))
        Dim Concluido = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Situacao_VEF.Concluido))
        Dim Cancelado = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Situacao_VEF.Cancelado))
        Dim Inicio = De.Value
        Dim Fim = Ate.Value.AddDays(1)

        Dim Itens As List(Of Item_VEF)
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Dim Consulta = From M In Contexto.Set(Of Movimento)()
                           Join V In Contexto.Set(Of View_Movimento_Pesquisa)() On V.Ordem_Movimento Equals M.Ordem
                           Join O In Contexto.Set(Of Operacoes)() On V.Ordem_Operacao Equals O.Ordem
                           Join P In Contexto.Set(Of View_Movimento_Prod_Serv)() On P.Ordem_Movimento Equals M.Ordem
                           Group Join C In Contexto.Set(Of Cli_For)() On C.Ordem Equals M.Ordem_Cli_For Into Clientes = Group
                           From C In Clientes.DefaultIfEmpty()
                           Where O.Tipo = Tipo_VEF AndAlso (Ordem_Filial = 0 OrElse M.Ordem_Filial = Ordem_Filial) AndAlso
                                 M.Data >= Inicio AndAlso M.Data < Fim AndAlso
                                 (M.Situacao_VEF Is Nothing OrElse (M.Situacao_VEF <> Concluido AndAlso M.Situacao_VEF <> Cancelado)) AndAlso
                                 Not P.Linha_Excluida
                           Order By M.Data, M.Sequencia, P.Numero_Linha
                           Select New With {M.Ordem, M.Sequencia, M.Data, .Codigo_Cli_For = C.Codigo, .Nome_Cli_For = C.Nome,
                                            P.Codigo, P.Nome, P.Quantidade, P.Estoque_Efetivado, P.Preco_Total_Com_Desconto}
            Itens = Consulta.ToList().Select(Function(R) Novo_Item(R.Ordem, R.Sequencia, R.Data, R.Codigo_Cli_For, R.Nome_Cli_For,
                                                                   R.Codigo, R.Nome, R.Quantidade, R.Estoque_Efetivado, R.Preco_Total_Com_Desconto)).
                                            Where(Function(I) I.Valor_Pendente > 0 OrElse I.Quantidade_Entregue < I.Quantidade).ToList()
        End Using

        Lista = New ObservableCollection(Of Item_VEF)(Itens)
        RaiseEvent Busca_Concluida()
    End Sub

    ''' <summary>
    ''' An item of a sale with what was delivered of it: the pending value is the item's total in
    ''' the proportion of the quantity not yet delivered.
    ''' </summary>
    Public Shared Function Novo_Item(Ordem_Movimento As Integer, Sequencia As Integer, Data As Date?, Codigo_Cli_For As String, Nome_Cli_For As String,
                                     Codigo_Prod_Serv As String, Nome_Prod_Serv As String, Quantidade As Decimal, Quantidade_Entregue As Decimal,
                                     Valor_Total As Decimal) As Item_VEF
        Dim Pendente = Math.Max(0D, Quantidade - Quantidade_Entregue)
        Return New Item_VEF With {
            .Ordem_Movimento = Ordem_Movimento, .Sequencia = Sequencia, .Data = Data,
            .Codigo_Cli_For = Codigo_Cli_For, .Nome_Cli_For = Nome_Cli_For,
            .Codigo_Prod_Serv = Codigo_Prod_Serv, .Nome_Prod_Serv = Nome_Prod_Serv,
            .Quantidade = Quantidade, .Quantidade_Entregue = Quantidade_Entregue, .Valor_Total = Valor_Total,
            .Valor_Pendente = If(Quantidade = 0, 0D, Math.Round(Valor_Total * Pendente / Quantidade, 2))}
    End Function

End Class
