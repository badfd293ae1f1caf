Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados

''' <summary>
''' The search of the payables/receivables maintenance and of its "my list" screens: the accounts of the kind of
''' Tipo_RecPag (both kinds when it is neither Pagar nor Receber) that pass the filters of Pesquisa_Filtro, listed
''' as the search view shows them (View_Financeiro_Contas_Busca), by due date.
''' </summary>
Public Class Classe_Financeiro_Contas_Manutencao_Busca
    Inherits S9Classe_Dados(Of View_Financeiro_Contas_Busca)
    Implements IControlador_Financeiro_Busca

    Private ReadOnly _Tipo_RecPag As Pagar_Receber
    Private ReadOnly _Tela_Origem As Tela_De_Origem
    Private ReadOnly _Acoes_Concluida As New List(Of Action)
    Private ReadOnly _Acoes_Cancelada As New List(Of Action)

    Public ReadOnly Property Pesquisa_Filtro As New Classe_Financeiro_Contas_Filtros_v2 Implements IControlador_Financeiro_Busca.Pesquisa_Filtro
    Public Property Tipo_Pesquisa As Tipos_Pesquisa_Financeiro = Tipos_Pesquisa_Financeiro.Por_Filtros Implements IControlador_Financeiro_Busca.Tipo_Pesquisa

    Public Sub New(Tipo_RecPag As Pagar_Receber, Tela_Origem As Tela_De_Origem)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        _Tipo_RecPag = Tipo_RecPag
        _Tela_Origem = Tela_Origem
        Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes = New Classe_Financeiro_Contas_Filtros_Configuracoes_v2(Tela_Origem.ToString() & "_" & Tipo_RecPag.ToString())
        AddHandler Pesquisa_Concluida, AddressOf Avisar_Fim_Pesquisa
    End Sub

    Public ReadOnly Property Tipo_RecPag As Pagar_Receber Implements IControlador_Financeiro_Busca.Tipo_RecPag
        Get
            Return _Tipo_RecPag
        End Get
    End Property

    Public ReadOnly Property Tela_Origem As Tela_De_Origem Implements IControlador_Financeiro_Busca.Tela_Origem
        Get
            Return _Tela_Origem
        End Get
    End Property

    Public Property Qtde_Registros As Integer Implements IControlador_Financeiro_Busca.Qtde_Por_Pagina
        Get
            Return Qtde_Por_Pagina
        End Get
        Set(value As Integer)
            Qtde_Por_Pagina = value
        End Set
    End Property

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Contas As IQueryable(Of Financeiro_Contas) = Contexto_Pesquisa.Set(Of Financeiro_Contas)()
        If _Tipo_RecPag = Pagar_Receber.Pagar OrElse _Tipo_RecPag = Pagar_Receber.Receber Then
            Dim Codigo_RecPag = Classe_Financeiro_Contas_Filtros_v2.Codigo(_Tipo_RecPag)
            Contas = Contas.Where(Function(C) C.Pagar_Receber = Codigo_RecPag)
        End If
        Contas = Pesquisa_Filtro.Aplicar(Contas)
        Return From V In Contexto_Pesquisa.Set(Of View_Financeiro_Contas_Busca)()
               Join C In Contas On V.Ordem Equals C.Ordem
               Order By C.Data_Vencimento, C.Ordem
               Select V
    End Function

    Public Overrides Sub Pesquisar() Implements IControlador_Financeiro_Busca.Pesquisar
        MyBase.Pesquisar()
    End Sub

    ''' <summary>
    ''' The search from its first page. Atualizar: read in a fresh context, so rows changed elsewhere show their stored
    ''' values; Acrescentar: the rows found are added to those already in Lista.
    ''' </summary>
    Public Overloads Sub Pesquisar(Atualizar As Boolean, Acrescentar As Boolean) Implements IControlador_Financeiro_Busca.Pesquisar
        If Atualizar Then
            If Contexto_Lista IsNot Contexto_Linha Then Contexto_Lista.Dispose()
            Contexto_Lista = Nothing
        End If
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, Acrescentar:=Acrescentar)
    End Sub

    Public Sub Adicionar_Handler_Pesquisa_Concluida(Acao As Action) Implements IControlador_Financeiro_Busca.Adicionar_Handler_Pesquisa_Concluida
        _Acoes_Concluida.Add(Acao)
    End Sub

    Public Sub Adicionar_Handler_Pesquisa_Cancelada(Acao As Action) Implements IControlador_Financeiro_Busca.Adicionar_Handler_Pesquisa_Cancelada
        _Acoes_Cancelada.Add(Acao)
    End Sub

    Private Sub Avisar_Fim_Pesquisa(sender As Object, e As Pesquisa_ConcluidaEventArgs)
        If e.Exception IsNot Nothing AndAlso _Acoes_Cancelada.Count > 0 Then e.Handled = True
        For Each Acao In If(e.Exception Is Nothing, _Acoes_Concluida, _Acoes_Cancelada).ToList()
            Acao.Invoke()
        Next
    End Sub

End Class
