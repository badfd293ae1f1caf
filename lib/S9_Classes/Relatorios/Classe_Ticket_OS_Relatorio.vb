Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The attendance ticket of a service order (printed from the order's screens): its number, customer, date, the item
''' it is about, its details under the names the order settings give them, the products and services of its movement,
''' and the text the ticket's settings keep for its foot.
''' </summary>
Public Class Classe_Ticket_OS_Relatorio
    Inherits S9Classe_Dados(Of View_Movimento_Prod_Serv)

    ''' <summary>The settings of the attendance ticket: the text printed at its foot (TEXTO_RODAPE).</summary>
    Public Class Configuracoes_Ordem_Agendamento
        Inherits Classe_Configuracoes_Filtros

        Public Sub New()
            MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID, 0, 0, "TICKET_ORDEM_ATENDIMENTO_OS", "", True)
        End Sub

        Public Property TEXTO_RODAPE As String
            Get
                Return Valor_Campo_Tipado("TEXTO_RODAPE", "")
            End Get
            Set(value As String)
                Valor_Campo("TEXTO_RODAPE") = value
            End Set
        End Property

        ''' <summary>Writes the settings.</summary>
        Public Overrides Sub Gravar_Linha()
            Gravar_Lista_Sync()
        End Sub
    End Class

    Private ReadOnly _Ordem_Movimento As Integer

    ''' <summary>Sequencia: the key of the order's movement.</summary>
    Public Sub New(Sequencia As Integer)
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        _Ordem_Movimento = Sequencia
    End Sub

    Public ReadOnly Property Controlador_Configuracoes_Ordem_Agendamento As New Configuracoes_Ordem_Agendamento

    ''' <summary>The products and services of the order's movement.</summary>
    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Ordem = _Ordem_Movimento
        Return Contexto_Pesquisa.Set(Of View_Movimento_Prod_Serv)().Where(Function(I) I.Ordem_Movimento = Ordem AndAlso Not I.Linha_Excluida).OrderBy(Function(I) I.Numero_Linha)
    End Function

    ''' <summary>Reads the order's items and prints the ticket.</summary>
    Public Overrides Sub Executa_Pesquisa(Optional Consulta As IQueryable = Nothing, Optional Pagina As Integer = 0, Optional Atualizar As Boolean = False,
                                          Optional Sem_Rastreamento As Boolean = False, Optional Acrescentar As Boolean = False,
                                          Optional Selecionar_Primeira As Boolean = False, Optional Sem_Evento As Boolean = False)
        MyBase.Executa_Pesquisa(Consulta, Pagina, Atualizar, True, Acrescentar, Selecionar_Primeira, Sem_Evento)
        Abrir_Relatorio()
    End Sub

    ''' <summary>Opens the ticket of the order with the items read.</summary>
    Private Sub Abrir_Relatorio()
        Dim Ordem = _Ordem_Movimento
        Dim OS As Movimento_Ordem_Servico
        Dim Movimento As Movimento
        Dim Cliente As Cli_For
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            OS = Contexto.Set(Of Movimento_Ordem_Servico)().AsNoTracking().FirstOrDefault(Function(O) O.Ordem_Movimento = Ordem)
            Movimento = Contexto.Set(Of Movimento)().AsNoTracking().FirstOrDefault(Function(M) M.Ordem = Ordem)
            Dim Ordem_Cliente = If(Movimento Is Nothing, 0, Movimento.Ordem_Cli_For)
            Cliente = Contexto.Set(Of Cli_For)().AsNoTracking().FirstOrDefault(Function(C) C.Ordem = Ordem_Cliente)
        End Using
        If OS Is Nothing Then Throw New InvalidOperationException("A ordem de serviço não foi encontrada. Grave-a antes de imprimir a ordem de atendimento.")

        Dim Layout As New Modelo_Relatorio("Ordem de Atendimento - O.S. " & OS.Numero)
        Layout.Coluna("Codigo", "Código").Coluna("Nome", "Descrição").Coluna("Quantidade", "Qtde", "N2")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        If Cliente IsNot Nothing Then Layout.Filtro("Cliente", Cliente.Codigo & " - " & Cliente.Nome)
        If Movimento IsNot Nothing Then Layout.Filtro("Data", Movimento.Data, "dd/MM/yyyy")
        Layout.Filtro("Item", OS.Nome_Prod_Serv)
        Dim Extrato As New Classe_OS_Extrato_Relatorio(OS.Ordem, New Classe_Configuracoes_Gerais_Ordem_Servico) With {.Ordem_Servico = OS}
        For Each Detalhe In Extrato.Detalhes()
            Layout.Filtro(Detalhe.Key, Detalhe.Value)
        Next
        Dim Rodape = Controlador_Configuracoes_Ordem_Agendamento.TEXTO_RODAPE
        If Not String.IsNullOrWhiteSpace(Rodape) Then Layout.Filtro("", Rodape)
        Relatorio.Abrir(Lista, Layout)
    End Sub

End Class
