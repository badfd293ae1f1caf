Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the history of the contacts made with customers in a period: of the customer, the employee who made
''' them and the kind of contact chosen (all when none), by customer and date, with who was spoken to and what was
''' said. Pesquisar_Contatos reads them and raises Pesquisa_Concluida; Chamada_Abrir_Relatorio_Contato prints them.
''' </summary>
Public Class Classe_Cli_For_Contato_Relatorio
    Inherits BindableBase

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    ''' <summary>The employee who made the contacts.</summary>
    Public ReadOnly Property Detalhe_Contato_Efetuado As New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Tipo As New Detalhes_Sub_Tabela(Of Tipo_Contato_Efetuado)(Conexao, "Codigo", "Nome", "Ordem")

    Private _Nome_Funcionario As String
    Private _Data_Inicio_Contato As Date? = New Date(Date.Today.Year, Date.Today.Month, 1)
    Private _Data_Final_Contato As Date? = Date.Today

    ''' <summary>The name of the employee chosen, shown beside the search.</summary>
    Public Property Nome_Funcionario As String
        Get
            Return _Nome_Funcionario
        End Get
        Set(value As String)
            SetProperty(_Nome_Funcionario, value)
        End Set
    End Property

    Public Property Data_Inicio_Contato As Date?
        Get
            Return _Data_Inicio_Contato
        End Get
        Set(value As Date?)
            SetProperty(_Data_Inicio_Contato, value)
        End Set
    End Property

    Public Property Data_Final_Contato As Date?
        Get
            Return _Data_Final_Contato
        End Get
        Set(value As Date?)
            SetProperty(_Data_Final_Contato, value)
        End Set
    End Property

    ''' <summary>The contacts read by the last search, by customer and date.</summary>
    Public Property Lista As New List(Of Linha_Contato_Efetuado)


    ''' <summary>Both dates required and the final one not before the initial one.</summary>
    Private Sub Validar()
        If Not Data_Inicio_Contato.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial", "O campo 'Data Inicial' deve ser preenchido.")
        If Not Data_Final_Contato.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final", "O campo 'Data Final' deve ser preenchido.")
        If Data_Final_Contato.Value.Date < Data_Inicio_Contato.Value.Date Then
            Throw New Campo_Incorreto("Data Inicial", "A data inicial não pode ser posterior à data final.")
        End If
    End Sub

    ''' <summary>Reads the contacts of the filters (Lista); Pesquisa_Concluida follows (with the error, if any).</summary>
    Public Sub Pesquisar_Contatos()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Dim Inicio = Data_Inicio_Contato.Value.Date, Fim = Data_Final_Contato.Value.Date.AddDays(1)
            Dim Cliente = Chave_Filtro(Detalhe_Cli_For), Funcionario = Chave_Filtro(Detalhe_Contato_Efetuado), Tipo = Chave_Filtro(Detalhe_Tipo)
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Contatos = (From C In Contexto.Set(Of View_Contatos_Efetuados_Tipo)().AsNoTracking()
                                Join P In Contexto.Set(Of Cli_For)() On C.Ordem_Cli_For Equals P.Ordem
                                Where C.Data >= Inicio AndAlso C.Data < Fim AndAlso
                                      (Cliente = 0 OrElse C.Ordem_Cli_For = Cliente) AndAlso (Funcionario = 0 OrElse C.Ordem_Funcionario = Funcionario) AndAlso
                                      (Tipo = 0 OrElse C.Ordem_Tipo_Contato = Tipo)
                                Select P.Codigo, P.Nome, C.Data, C.Codigo_Tipo_Contato, C.Nome_Funcionario, C.Falou_Com, C.Descricao).ToList()
                Lista = Contatos.Select(Function(C) New Linha_Contato_Efetuado With {.Cliente = C.Codigo & " - " & C.Nome, .Data = C.Data,
                                                                                    .Tipo = C.Codigo_Tipo_Contato, .Funcionario = C.Nome_Funcionario,
                                                                                    .Falou_Com = C.Falou_Com, .Descricao = C.Descricao}).
                                 OrderBy(Function(C) C.Cliente).ThenBy(Function(C) C.Data).ToList()
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the contacts read, under their customer.</summary>
    Public Sub Chamada_Abrir_Relatorio_Contato()
        Dim Layout As New Modelo_Relatorio("Histórico de Contatos")
        Layout.Campo_Grupo = "Cliente"
        Layout.Titulo_Grupo = "Cliente: "
        Layout.Coluna("Data", "Data", "dd/MM/yyyy HH:mm").Coluna("Tipo", "Tipo").Coluna("Funcionario", "Funcionário").
            Coluna("Falou_Com", "Falou com").Coluna("Descricao", "Descrição")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicio_Contato.Value.ToString("dd/MM/yyyy") & " a " & Data_Final_Contato.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Cliente", Detalhe_Cli_For.Valor_Detalhe)
        Layout.Filtro("Funcionário", Nome_Funcionario)
        Layout.Filtro("Tipo de Contato", Detalhe_Tipo.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Lista, Layout)
    End Sub

End Class
