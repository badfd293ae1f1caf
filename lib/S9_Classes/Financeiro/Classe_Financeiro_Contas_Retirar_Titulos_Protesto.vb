Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The withdrawal of titles from protest: the receivables of the accounts search (Controlador_Financeiro_Contas,
''' narrowed by Pesquisa_Filtro to the protested ones) are listed in Lista_Contas_Retirar_Protesto, those chosen are
''' marked Selecionado, and Retirar_Protesto takes them out of protest (Protestado cleared, the history written in the
''' log). Filial_Busca is the branch searched, with the e-mail server chosen for the request; Buscar_Email reads the
''' customer's e-mail the request goes to.
''' </summary>
Public Class Classe_Financeiro_Contas_Retirar_Titulos_Protesto
    Inherits BindableBase

    Private _Lista_Contas_Retirar_Protesto As New ObservableCollection(Of View_Financeiro_Contas_Busca)
    Private _Filial_Busca As Filiais
    Private _Ordem_Layout_Email As Integer
    Private _Ordem_Configuracao_Email As Integer
    Private _Retorno_Erro As String = ""
    Private _Informacoes As Date = Date.Today
    Private _Valor_Contas_Selecionadas As Decimal

    Public ReadOnly Property Controlador_Financeiro_Contas As New Classe_Financeiro_Contas_v2(Pagar_Receber.Receber, Tela_De_Origem.Contas_A_Receber)

    ''' <summary>The receivables settings the request's report reads (how values are classified, the months of forecast).</summary>
    Public ReadOnly Property Config_Financeiro As New Classe_Financeiro_Contas_Configuracoes_v2(Pagar_Receber.Receber, Tela_De_Origem.Contas_A_Receber)

    Public ReadOnly Property Pesquisa_Filtro As Classe_Financeiro_Contas_Filtros_v2
        Get
            Return Controlador_Financeiro_Contas.Pesquisa_Filtro
        End Get
    End Property

    ''' <summary>
    ''' The code of the group of account kinds of the titles (Tipos_De_Conta_Grupo): the group of the search's settings
    ''' when it is one of receivables (of customers or of cards); else the titles chosen decide, when all are
    ''' receivables: of cards when all are card slips, of customers otherwise.
    ''' </summary>
    Public ReadOnly Property Tipo_Conta As String
        Get
            Dim Configurado = Convert.ToString(Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes.Tipos_De_Conta)
            Dim Clientes = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipos_De_Conta_Grupo.Receber_Cliente)
            Dim Cartoes = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipos_De_Conta_Grupo.Receber_Cartao_Credito)
            If Configurado = Clientes OrElse Configurado = Cartoes Then Return Configurado
            Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
            Dim Escolhidos = If(Lista_Contas_Retirar_Protesto, New ObservableCollection(Of View_Financeiro_Contas_Busca)).Where(Function(C) C.Selecionado).ToList()
            If Escolhidos.Count = 0 OrElse Escolhidos.Any(Function(C) C.Pagar_Receber <> Receber) Then Return Configurado
            Dim Codigos_Cartao = Classe_Financeiro_Contas_Filtros_v2.Codigos_Cartao()
            Return If(Escolhidos.All(Function(C) Codigos_Cartao.Contains(C.Tipo)), Cartoes, Clientes)
        End Get
    End Property

    Public Property Lista_Contas_Retirar_Protesto As ObservableCollection(Of View_Financeiro_Contas_Busca)
        Get
            Return _Lista_Contas_Retirar_Protesto
        End Get
        Set(value As ObservableCollection(Of View_Financeiro_Contas_Busca))
            SetProperty(_Lista_Contas_Retirar_Protesto, value)
        End Set
    End Property

    ''' <summary>The branch of the search (read by Transferir_Itens_Lista); Nothing when none was searched.</summary>
    Public Property Filial_Busca As Filiais
        Get
            Return _Filial_Busca
        End Get
        Set(value As Filiais)
            SetProperty(_Filial_Busca, value)
        End Set
    End Property

    Public Property Ordem_Layout_Email As Integer
        Get
            Return _Ordem_Layout_Email
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Layout_Email, value)
        End Set
    End Property

    Public Property Ordem_Configuracao_Email As Integer
        Get
            Return _Ordem_Configuracao_Email
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Configuracao_Email, value)
            If Filial_Busca IsNot Nothing Then Filial_Busca.Configuracao_Email_Retirar_Titulo = If(Lista_Configuracoes_Email.FirstOrDefault(Function(C) C.Ordem = value), Filial_Busca.Configuracao_Email_Retirar_Titulo)
        End Set
    End Property

    ''' <summary>The finance e-mail layouts and the e-mail servers to choose from (read by Transferir_Itens_Lista).</summary>
    Public Property Lista_Layouts_Email As New List(Of Configuracoes_Email_Layout)
    Public Property Lista_Configuracoes_Email As New List(Of Configuracoes_Email)

    ''' <summary>Why the last withdrawal was refused.</summary>
    Public Property Retorno_Erro As String
        Get
            Return _Retorno_Erro
        End Get
        Set(value As String)
            SetProperty(_Retorno_Erro, value)
        End Set
    End Property

    ''' <summary>The date of the withdrawal.</summary>
    Public Property Informacoes As Date
        Get
            Return _Informacoes
        End Get
        Set(value As Date)
            SetProperty(_Informacoes, value)
        End Set
    End Property

    ''' <summary>The total of the titles chosen.</summary>
    Public Property Valor_Contas_Selecionadas As Decimal
        Get
            Return _Valor_Contas_Selecionadas
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Contas_Selecionadas, value)
        End Set
    End Property

    Private Shared Function Conectar() As S9DbContext
        Return S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Function

    ''' <summary>
    ''' Lists the accounts the search found (as the accounts search view shows them, none chosen) and reads the branch
    ''' searched with the e-mail server chosen (the first one when none is), the layouts and servers to choose from and the
    ''' receivables settings.
    ''' </summary>
    Public Sub Transferir_Itens_Lista()
        Dim Ordens = Controlador_Financeiro_Contas.Lista.Cast(Of Financeiro_Contas)().Select(Function(C) C.Ordem).ToList()
        Dim Ordem_Filial = CInt(Val(If(Pesquisa_Filtro.Detalhe_Filial.Valor_Salvar, 0)))
        Config_Financeiro.Carregar_Configuracoes_Anteriores()
        Using Contexto = Conectar()
            Lista_Contas_Retirar_Protesto = New ObservableCollection(Of View_Financeiro_Contas_Busca)(
                Contexto.Set(Of View_Financeiro_Contas_Busca)().AsNoTracking().Where(Function(C) Ordens.Contains(C.Ordem)).OrderBy(Function(C) C.Data_Vencimento).ToList())
            Lista_Layouts_Email = Classe_Configuracoes_Email_Layout.Layouts_Do_Tipo(Contexto, Tipo_Tela_Email.Financeiro)
            Lista_Configuracoes_Email = Classe_Configuracoes_Email.Configuracoes_Por_Nome(Contexto)
            Envia_Propriedade_Alterada("Lista_Layouts_Email")
            Envia_Propriedade_Alterada("Lista_Configuracoes_Email")
            Filial_Busca = Contexto.Set(Of Filiais)().AsNoTracking().FirstOrDefault(Function(F) F.Ordem = Ordem_Filial)
            If Filial_Busca IsNot Nothing Then Filial_Busca.Configuracao_Email_Retirar_Titulo = Classe_Configuracoes_Email.Configuracao_Ou_Primeira(Contexto, Ordem_Configuracao_Email)
        End Using
    End Sub

    ''' <summary>Marks as chosen the rows given (the others not) and totals them.</summary>
    Public Sub Atualizar_Valor_Contas_Selecionadas(Selecionadas As IEnumerable(Of View_Financeiro_Contas_Busca))
        Dim Escolhidas = If(Selecionadas, Enumerable.Empty(Of View_Financeiro_Contas_Busca)()).ToList()
        For Each Conta In Lista_Contas_Retirar_Protesto
            Conta.Selecionado = Escolhidas.Contains(Conta)
        Next
        Valor_Contas_Selecionadas = Escolhidas.Sum(Function(C) C.Valor_Total)
    End Sub

    ''' <summary>The e-mail of the customer of the titles chosen (the first of his contacts that has one).</summary>
    Public Sub Buscar_Email()
        Dim Conta = Lista_Contas_Retirar_Protesto.FirstOrDefault(Function(C) C.Selecionado)
        Dim Ordem_Cli_For = If(Conta Is Nothing, 0, Conta.Ordem_Cli_For)
        Using Contexto = Conectar()
            Controlador_Financeiro_Contas.Cliente_Email_Busca = If(Contexto.Set(Of Cli_For_Contatos)().AsNoTracking().
                Where(Function(C) C.Ordem_Cli_For = Ordem_Cli_For AndAlso C.Email <> "").Select(Function(C) C.Email).FirstOrDefault(), "")
        End Using
    End Sub

    ''' <summary>
    ''' Takes the titles chosen of Lista out of protest on the date Data_Retirada, writing Historico in the log of each.
    ''' Returns how many were withdrawn, or -1 with none chosen, -2 with the database offline, -3 with the branch
    ''' searched blocked or inactive (Retorno_Erro says so) and -4 with no branch searched.
    ''' </summary>
    Public Async Function Retirar_Protesto(Lista As IEnumerable(Of View_Financeiro_Contas_Busca), Data_Retirada As Date, Optional Historico As String = "") As Task(Of Integer)
        Retorno_Erro = ""
        Dim Ordens = If(Lista, Enumerable.Empty(Of View_Financeiro_Contas_Busca)()).Where(Function(C) C.Selecionado).Select(Function(C) C.Ordem).Distinct().ToList()
        If Ordens.Count = 0 Then Return -1
        If Ambiente.Sistema.Instancia.Utilizando_Base_Offline Then Return -2
        If Filial_Busca Is Nothing Then Return -4
        If Filial_Busca.Bloqueado OrElse Filial_Busca.Inativo Then
            Retorno_Erro = "A filial " & Filial_Busca.Nome & " não está habilitada para lançamentos!"
            Return -3
        End If
        Dim Ordem_Filial = Filial_Busca.Ordem
        Dim Texto = "Protesto retirado em " & Data_Retirada.ToString("dd/MM/yyyy") & If(String.IsNullOrWhiteSpace(Historico), "", ": " & Historico.Trim())
        Return Await Task.Run(Function()
                                  Dim Retiradas As List(Of Financeiro_Contas)
                                  Using Contexto = Conectar()
                                      Retiradas = Contexto.Set(Of Financeiro_Contas)().Where(Function(C) Ordens.Contains(C.Ordem) AndAlso C.Protestado).ToList()
                                      For Each Conta In Retiradas
                                          Conta.Protestado = False
                                      Next
                                      Contexto.SaveChanges()
                                  End Using
                                  For Each Conta In Retiradas
                                      Gravar_Log(Modulo_Log.Telas, Tela_Origem_Logs.Cobranca_Retirar_Protesto, Tipo_Log.Alteracao, Nivel_Log.Usuário, Texto, Conta.Ordem, Conta.Valor_Total, Conta.Descricao, Ordem_Filial)
                                  Next
                                  If Retiradas.Count = 0 Then Retorno_Erro = "Nenhum dos títulos escolhidos está em protesto!"
                                  Return Retiradas.Count
                              End Function)
    End Function

End Class
