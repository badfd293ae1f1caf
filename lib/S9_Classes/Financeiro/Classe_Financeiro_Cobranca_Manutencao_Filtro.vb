Imports System.Collections.ObjectModel
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The filters of the searches of the collection (Tela_Busca_Cobranca_Pendencias): which search (Tipo_Busca: steps
''' with no result, protests not received, protested accounts paid and to be withdrawn), the branch, the kind of
''' account (Tipo) and its step (Passo), the due date period (Data_De, Data_Ate), the period the accounts were sent to
''' protest in and the least value. Kept for the user by Gravar_Lista.
''' </summary>
Public Class Classe_Financeiro_Cobranca_Manutencao_Filtro
    Inherits Classe_Configuracoes_Filtros

    Public Enum Enum_Tipo_Busca_Cobranca
        Pendencia_Pago
        Incluir_Protesto
        Retirar_Protesto
        Cobrancas_Sem_Resultado
        Protestos_Nao_Recebidos_No_Prazo
        Titulos_A_Retirar_Protesto
    End Enum

    Private _Tipo_Busca As Enum_Tipo_Busca_Cobranca
    Private _Tipo As String = ""
    Private _Lista_Passos As New ObservableCollection(Of Grupos_Passos_Cobranca_Itens)

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Ordem_De(Ambiente.Filial_Atual.Instancia), Ordem_De(Ambiente.Usuario_Atual.Instancia), "Busca_Cobranca_Pendencias", "", True)
        If Valor_Campo_Tipado("Ordem_Filial", 0) <> 0 Then Detalhe_Filial.Valor_Salvar = Valor_Campo_Tipado("Ordem_Filial", 0)
        AddHandler Detalhe_Filial.Valor_SalvarChanged, Sub() Valor_Campo("Ordem_Filial") = Ordem_Filial
    End Sub

    Public Property Tipo_Busca As Enum_Tipo_Busca_Cobranca
        Get
            Return _Tipo_Busca
        End Get
        Set(value As Enum_Tipo_Busca_Cobranca)
            SetProperty(_Tipo_Busca, value)
        End Set
    End Property

    ''' <summary>Steps still open past their date (collections with no result).</summary>
    Public Property Tipo_Busca_Pendencia As Boolean
        Get
            Return Tipo_Busca = Enum_Tipo_Busca_Cobranca.Cobrancas_Sem_Resultado
        End Get
        Set(value As Boolean)
            If value Then Tipo_Busca = Enum_Tipo_Busca_Cobranca.Cobrancas_Sem_Resultado
        End Set
    End Property

    ''' <summary>Protested accounts still open.</summary>
    Public Property Tipo_Busca_Protesto_Nao_Recebido As Boolean
        Get
            Return Tipo_Busca = Enum_Tipo_Busca_Cobranca.Protestos_Nao_Recebidos_No_Prazo
        End Get
        Set(value As Boolean)
            If value Then Tipo_Busca = Enum_Tipo_Busca_Cobranca.Protestos_Nao_Recebidos_No_Prazo
        End Set
    End Property

    ''' <summary>Protested accounts already paid (their protest to be withdrawn).</summary>
    Public Property Tipo_Busca_Titulos_Retirar_Protesto As Boolean
        Get
            Return Tipo_Busca = Enum_Tipo_Busca_Cobranca.Titulos_A_Retirar_Protesto
        End Get
        Set(value As Boolean)
            If value Then Tipo_Busca = Enum_Tipo_Busca_Cobranca.Titulos_A_Retirar_Protesto
        End Set
    End Property

    ''' <summary>The code of the kind of account (Tipos_Conta) whose steps are searched ("": any).</summary>
    Public Property Tipo As String
        Get
            Return _Tipo
        End Get
        Set(value As String)
            SetProperty(_Tipo, If(value, ""))
        End Set
    End Property

    ''' <summary>The steps of the groups of the kind of account, read by Carregar_Passos.</summary>
    Public Property Lista_Passos As ObservableCollection(Of Grupos_Passos_Cobranca_Itens)
        Get
            Return _Lista_Passos
        End Get
        Set(value As ObservableCollection(Of Grupos_Passos_Cobranca_Itens))
            SetProperty(_Lista_Passos, value)
        End Set
    End Property

    ''' <summary>The step searched (Grupos_Passos_Cobranca_Itens.Ordem, 0: any).</summary>
    Public Property Passo As Integer
        Get
            Return Valor_Campo_Tipado("Passo", 0)
        End Get
        Set(value As Integer)
            Valor_Campo("Passo") = value
            Envia_Propriedade_Alterada("Passo")
        End Set
    End Property

    Private Function Data(Campo As String) As Date?
        Dim Valor = Valor_Campo(Campo)
        Dim Lida As Date
        If Valor Is Nothing OrElse Not Date.TryParse(CStr(Valor), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Lida) Then Return Nothing
        Return Lida.Date
    End Function

    Private Sub Data(Campo As String, Valor As Date?)
        Valor_Campo(Campo) = If(Valor.HasValue, Valor.Value.ToString("yyyy-MM-dd"), Nothing)
        Envia_Propriedade_Alterada(Campo)
    End Sub

    Public Property Data_De As Date?
        Get
            Return Data("Data_De")
        End Get
        Set(value As Date?)
            Data("Data_De", value)
        End Set
    End Property

    Public Property Data_Ate As Date?
        Get
            Return Data("Data_Ate")
        End Get
        Set(value As Date?)
            Data("Data_Ate", value)
        End Set
    End Property

    ''' <summary>The period the protested accounts were sent to protest in (their protest step taken), in the searches of protests.</summary>
    Public Property Data_Pesquisa_Protestado_De As Date?
        Get
            Return Data("Data_Pesquisa_Protestado_De")
        End Get
        Set(value As Date?)
            Data("Data_Pesquisa_Protestado_De", value)
        End Set
    End Property

    Public Property Data_Pesquisa_Protestado_Ate As Date?
        Get
            Return Data("Data_Pesquisa_Protestado_Ate")
        End Get
        Set(value As Date?)
            Data("Data_Pesquisa_Protestado_Ate", value)
        End Set
    End Property

    ''' <summary>The least value of the accounts (0: any).</summary>
    Public Property Valor As Decimal
        Get
            Return Valor_Campo_Tipado("Valor", 0D)
        End Get
        Set(value As Decimal)
            Valor_Campo("Valor") = value
            Envia_Propriedade_Alterada("Valor")
        End Set
    End Property

    Private ReadOnly Property Ordem_Filial As Integer
        Get
            Return If(Detalhe_Filial.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe_Filial.Valor_Salvar), 0, CInt(Detalhe_Filial.Valor_Salvar))
        End Get
    End Property

    ''' <summary>Reads into Lista_Passos the steps of the groups of the kind of account Tipo (of the branch, when chosen).</summary>
    Public Function Carregar_Passos() As Task
        Dim Codigo = Tipo, Filial = Ordem_Filial
        Return Task.Run(Sub()
                            Using Contexto = Classe_Cobranca_Manutencao.Conectar()
                                Dim Grupos = Contexto.Set(Of Grupos_Passos_Cobranca)().Where(Function(G) G.Tipo = Codigo AndAlso (Filial = 0 OrElse G.Ordem_Filial = Filial)).Select(Function(G) G.Ordem)
                                Lista_Passos = New ObservableCollection(Of Grupos_Passos_Cobranca_Itens)(
                                    Contexto.Set(Of Grupos_Passos_Cobranca_Itens)().AsNoTracking().Where(Function(I) Grupos.Contains(I.Ordem_Grupo)).OrderBy(Function(I) I.Sequencia).ToList())
                            End Using
                        End Sub)
    End Function

    ''' <summary>Back to no filter (the kind of search stays).</summary>
    Public Sub Limpar_Propriedades()
        Tipo = ""
        Passo = 0
        Data_De = Nothing
        Data_Ate = Nothing
        Data_Pesquisa_Protestado_De = Nothing
        Data_Pesquisa_Protestado_Ate = Nothing
        Valor = 0
        Detalhe_Filial.Inicializar()
        Valor_Campo("Ordem_Filial") = 0
        Lista_Passos = New ObservableCollection(Of Grupos_Passos_Cobranca_Itens)
    End Sub

    ''' <summary>The collection steps the filters select, the oldest due date first.</summary>
    Public Function Aplicar(Contexto As S9DbContext) As IQueryable(Of View_Financeiro_Cobranca_Passos)
        Dim Consulta As IQueryable(Of View_Financeiro_Cobranca_Passos) = Contexto.Set(Of View_Financeiro_Cobranca_Passos)().AsNoTracking()
        Dim Aberta = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Contas = Contexto.Set(Of Financeiro_Contas)()
        Select Case Tipo_Busca
            Case Enum_Tipo_Busca_Cobranca.Cobrancas_Sem_Resultado, Enum_Tipo_Busca_Cobranca.Pendencia_Pago
                Dim Hoje = Date.Today
                Consulta = Consulta.Where(Function(P) Not P.Concluido AndAlso P.Data_Prevista < Hoje)
            Case Enum_Tipo_Busca_Cobranca.Protestos_Nao_Recebidos_No_Prazo, Enum_Tipo_Busca_Cobranca.Incluir_Protesto
                Dim Abertas = Contas.Where(Function(C) C.Protestado AndAlso C.Situacao = Aberta).Select(Function(C) C.Ordem)
                Consulta = Consulta.Where(Function(P) Not P.Concluido AndAlso Abertas.Contains(P.Ordem_Conta))
            Case Enum_Tipo_Busca_Cobranca.Titulos_A_Retirar_Protesto, Enum_Tipo_Busca_Cobranca.Retirar_Protesto
                Dim Pagas = Contas.Where(Function(C) C.Protestado AndAlso C.Situacao <> Aberta).Select(Function(C) C.Ordem)
                Consulta = Consulta.Where(Function(P) Pagas.Contains(P.Ordem_Conta))
        End Select
        If Tipo_Busca <> Enum_Tipo_Busca_Cobranca.Cobrancas_Sem_Resultado AndAlso Tipo_Busca <> Enum_Tipo_Busca_Cobranca.Pendencia_Pago AndAlso
           (Data_Pesquisa_Protestado_De.HasValue OrElse Data_Pesquisa_Protestado_Ate.HasValue) Then
            ' The accounts whose protest step was taken in the period.
            Dim Protesto = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Passos_Cobranca.Protesto))
            Dim Protestos = Contexto.Set(Of View_Financeiro_Cobranca_Passos)().Where(Function(P) P.Concluido AndAlso P.Tipo_Passo_Cobranca = Protesto)
            If Data_Pesquisa_Protestado_De.HasValue Then
                Dim De = Data_Pesquisa_Protestado_De.Value
                Protestos = Protestos.Where(Function(P) P.Data_Conclusao >= De)
            End If
            If Data_Pesquisa_Protestado_Ate.HasValue Then
                Dim Ate = Data_Pesquisa_Protestado_Ate.Value.AddDays(1)
                Protestos = Protestos.Where(Function(P) P.Data_Conclusao < Ate)
            End If
            Dim Protestadas = Protestos.Select(Function(P) P.Ordem_Conta)
            Consulta = Consulta.Where(Function(P) Protestadas.Contains(P.Ordem_Conta))
        End If
        Dim Filial = Ordem_Filial, Codigo = Tipo, Item = Passo, Minimo = Valor
        If Filial <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Filial_Conta_Pagar = Filial)
        If Codigo <> "" Then Consulta = Consulta.Where(Function(P) P.Tipo_Conta_Pagar = Codigo)
        If Item <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Grupo_Item = Item)
        If Minimo > 0 Then Consulta = Consulta.Where(Function(P) P.Valor_Base >= Minimo)
        If Data_De.HasValue Then
            Dim De = Data_De.Value
            Consulta = Consulta.Where(Function(P) P.Data_Vencimento >= De)
        End If
        If Data_Ate.HasValue Then
            Dim Ate = Data_Ate.Value.AddDays(1)
            Consulta = Consulta.Where(Function(P) P.Data_Vencimento < Ate)
        End If
        Return Consulta.OrderBy(Function(P) P.Data_Vencimento).ThenBy(Function(P) P.Ordem)
    End Function

End Class
