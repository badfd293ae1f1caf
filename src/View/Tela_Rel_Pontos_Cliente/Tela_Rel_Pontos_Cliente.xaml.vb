' Prints a customer loyalty points report and lets the user pick a customer through a search
' screen. Imprimir_Relatorio reads its filters from the Relatorio_Pontos_ClienteViewModel in
' DataContext, fills the report header, logs the print and opens the report with the view model's
' list. Clicking the lookup on Cliente_Codigo shrinks the screen by animation and then opens the
' search. When the search finishes, the screen is animated back to its minimum size, and the
' chosen entity's Ordem is stored in the view model. Ocorreu_Erro turns validation exceptions into
' an error message on the matching field and shows a dialog.
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Ambiente.Ambiente
Imports S9_Ambiente.Ambiente.TipoObj
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Log.[Enum]
Imports S9_Classes
Imports S9_Classes.Relatorios_Fidelidade.ViewModel
Imports S9_Excecao.Validacao
Imports S9_Recursos.Idioma
Imports S9_Telas.View.Tela_Rel_Pontos_Cliente
Imports S9_Funcoes

Namespace View.Tela_Rel_Pontos_Cliente
Public Class Tela_Rel_Pontos_Cliente
#Region "Declaração de Variáveis"

    ''' <summary>
    ''' Search screen created anew on each lookup click; WithEvents lets Terminou_Pesquisa bind to
    ''' whichever instance is current.
    ''' </summary>
    Dim WithEvents _Pesquisa_Clientes As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

#End Region
#Region "Métodos"

    ''' <summary>
    ''' Fills the report header from the view model, writes the log entry, then opens the report
    ''' with vm.Lista_Relatorio as its rows.
    ''' </summary>
    Private Sub Imprimir_Relatorio()
        Dim vm As Relatorio_Pontos_ClienteViewModel = DataContext
        ' Read once so the Data and Hora fields below show the same moment.
        Dim Data As Date? = vm.Data_Atual

        ' The page-break choice must be given at construction, so it is passed before any header
        ' field is set.
        Dim Relatorio As New Relatorio_Fidelidade_Pontos_Cliente(vm.Quebrar_Pagina)

        Relatorio.Empresa.Text = Sistema.Nome_Empresa
        ' The branch is shown as key and detail joined by " - ", for example "01 - Matriz".
        Relatorio.L_Filial.Text = vm.Detalhe_Filial.Chave_Unica & " - " & vm.Detalhe_Filial.Detalhe

        Relatorio.Data_Inicial.Value = vm.Data_Inicial
        Relatorio.Data_Final.Value = vm.Data_Final

        Relatorio.Data.Value = Data
        Relatorio.Hora.Value = Data

        'aplica imagem--------------------------------------------------------------------------
        S9_Classes.Relatorio.Aplica_Imagem(Relatorio.Imagem, Relatorio.Imagem.Location, Relatorio.Imagem.Size)

        ' The print action is logged before the report opens, so it is recorded even if opening
        ' fails.
        Escrever(Modulo.Modulo_Relatorio_Financeiro, Telas.Tela_Rel_Pontos_Cliente, Acao_INTERMEDIARIO.PRINT_INTERMEDIARIO)
        S9_Classes.Relatorio.Abrir(vm.Lista_Relatorio, Relatorio)
    End Sub

    ''' <summary>
    ''' Defaults to the exception message and the print button; only known validation cases change
    ''' the message or mark a field.
    ''' </summary>
    Private Sub Ocorreu_Erro(ex As Exception)
        Dim mensagem_erro As String = ex.Message
        Dim controle_erro As Control = BImprimir

        ' Exact type comparison: a subclass of Campo_Obrigatorio_Branco takes neither branch and
        ' shows only its message. A field name other than the three below marks no field.
        If GetType(S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco).Equals(ex.GetType) Then
            Dim exTipada As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco = ex
            Select Case exTipada.Nome_Campo
                Case "Filial"
                    controle_erro = Busca_Filial_Filtro
                    Busca_Filial_Filtro.Mensagem_Erro = mensagem_erro
                Case "Data Inicial"
                    controle_erro = Data_Inicial
                    Data_Inicial.Mensagem_Erro = mensagem_erro
                Case "Data Final"
                    controle_erro = Data_Final
                    Data_Final.Mensagem_Erro = mensagem_erro
            End Select
        ElseIf GetType(S9_Excecao.Excecoes.Validacao.Campo_Corporate).Equals(ex.GetType) Then
            ' Corporate validation replaces the exception text with the system's standard report
            ' message.
            mensagem_erro = Sistema.Mensagem_Padrao_Para_Corporate_Relatorio
        End If

        ' The dialog uses BImprimir as its OK button.
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", mensagem_erro,
                                                    Botao_OK:=BImprimir)
        Return
    End Sub

#End Region
#Region "Eventos e Delegates Controles"

    ''' <summary>
    ''' Escape closes the screen through its header; Handled stops the key from reaching parent
    ''' elements.
    ''' </summary>
    Private Sub Tela_Relatorio_Resumo_Producao_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            Case Key.Escape
                Cabecalho.Fechar()
                e.Handled = True
        End Select
    End Sub

    Private Sub Tela_Relatorio_Resumo_Producao_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Focus starts on the branch filter.
        Busca_Filial_Filtro.Focus()
    End Sub

    Private Sub Cliente_Codigo_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Cliente_Codigo.Clicou_Lupa
        'Componentes para animação
        Dim fast As Decimal = 100
        Dim tela_a_esconder As FrameworkElement = Me

        ' Template names offered by the search; only Busca_Completa_CliFor turns on photo search.
        Dim controles_busca_cfop() As String = {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}
        _Pesquisa_Clientes = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca", controles_busca_cfop, "Estilo_Expander_Busca_Outros", "Estilo_Borda_Externa_Outros", "Nome",
                                                                                                                        New CustomerSupplierSearchFilterView(), Nothing, Nothing,
                                                                                                                        False, False,
                                                                                                                        Nothing, "", "Últimos Acessados",
                                                                                                                        Nothing, True, Nothing, False, Versao_Shop.Padrao,
                                                                                                                        New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Keeps photo search in step with the template the user switches to; the next line sets it
        ' for the starting layout.
        AddHandler _Pesquisa_Clientes.Alterou_Template, Sub(send As Object, Nome_Template As String) _Pesquisa_Clientes.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
        _Pesquisa_Clientes.Controlador.Pesquisar_Fotos = _Pesquisa_Clientes.Layout_Inicial = "Busca_Completa_CliFor"

        ' Clears earlier filter values, then limits the search to active clients and suppliers,
        ' three records per page.
        With _Pesquisa_Clientes.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Registros_Pagina = 3
            .Ativo = True
        End With

        Dim Janela_Pai As Window = Janela_Responsavel

        ' Height shrinks first. On completion it sets the final height and, inside a
        ' JaltaRioJanela_Host, narrows the window.
        Modulo_Animacoes.Animar_Altura(tela_a_esconder, tela_a_esconder.ActualHeight, _Pesquisa_Clientes.Altura_Minima, Nothing, fast, 0,
                                    Sub()
                                        tela_a_esconder.Height = _Pesquisa_Clientes.Altura_Minima
                                        If TypeOf Janela_Pai Is JaltaRioControls.JaltaRioJanela_Host Then Janela_Pai.Width = _Pesquisa_Clientes.Largura_Minima
                                    End Sub, False)
        ' The width animation's completion opens the search. Opacity is set to 0 before
        ' Abrir_Selecao, and Exibir is then called with the same speed, 100.
        Modulo_Animacoes.Animar_Largura(tela_a_esconder, tela_a_esconder.ActualWidth, _Pesquisa_Clientes.Largura_Minima, Nothing, fast, 0,
                                    Sub()
                                        _Pesquisa_Clientes.Opacity = 0
                                        _Pesquisa_Clientes.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Data_Inicial, Cliente_Codigo.Text, New Thickness(30, 40, 30, 40),
                                               Cliente_Codigo, False, True, True, True, True)
                                        _Pesquisa_Clientes.Exibir(fast, 0, Nothing, True)
                                        tela_a_esconder.Width = _Pesquisa_Clientes.Largura_Minima
                                        If TypeOf Janela_Pai Is JaltaRioControls.JaltaRioJanela_Host Then Janela_Pai.Height = _Pesquisa_Clientes.Altura_Minima
                                    End Sub, False)
    End Sub

    ''' <summary>
    ''' Runs when the search closes. The screen is restored to Tela_Raiz's minimum size whether or
    ''' not a customer was chosen.
    ''' </summary>
    Private Sub _Pesquisa_Clientes_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Clientes.Terminou_Pesquisa
        Dim VM As Relatorio_Pontos_ClienteViewModel = DataContext
        Dim Tela_A_Esconder As FrameworkElement
        Dim Janela_Pai As Window
        Dim variavel_fast As Decimal = 100

        Janela_Pai = Janela_Responsavel
        Tela_A_Esconder = Me

        Modulo_Animacoes.Animar_Altura(Tela_A_Esconder, Tela_A_Esconder.ActualHeight, Tela_Raiz.MinHeight, Nothing, variavel_fast, 0, Sub() Tela_A_Esconder.Height = Tela_Raiz.MinHeight, True)
        Modulo_Animacoes.Animar_Largura(Tela_A_Esconder, Tela_A_Esconder.ActualWidth, Tela_Raiz.MinWidth, Nothing, variavel_fast, 0, Sub() Tela_A_Esconder.Width = Tela_Raiz.MinWidth, True)

        ' On cancel or with no selection, focus goes back to the code field and the view model is
        ' left unchanged.
        If Cancelado Or Entidade_Selecionada Is Nothing Then
            Cliente_Codigo.Focus()
            Exit Sub
        End If

        ' The selected record's Ordem becomes the customer key that the view model uses.
        VM.Detalhe_Cli_For.Chave_Primaria = Entidade_Selecionada.Ordem
    End Sub

#End Region

End Class
End Namespace
