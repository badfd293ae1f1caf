' Code-behind for a form with branch, customer and points fields, whose view model is the
' DataContext. Errors are routed by exception type: validation errors that name a field mark that
' field's control and hand it to the dialog, while any other error shows a plain dialog. Clicking
' the customer field's lookup builds a new search panel in the shared _Pesquisa_Fornecedor field,
' grows this panel to the search's minimum size and then opens the search. Its Terminou_Pesquisa
' event shrinks the panel back to Tela_Raiz's minimum size and copies the chosen record into
' ViewModel.Detalhe_Cli_For. F5 and F2 run the clear and confirm buttons' commands.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes.ViewModel.Tela_Converter_Pontos_Credito
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Classe_Dados
Imports JaltaRioControls

Public Class Tela_Converter_Pontos_Credito
    ''' <summary>
    ''' Declared WithEvents so the Terminou_Pesquisa handler follows whichever instance the lookup
    ''' click last assigned here.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    Private ReadOnly Property ViewModel As Tela_Converter_Pontos_CreditoViewModel
        Get
            ' Implicit conversion from DataContext, so a DataContext of any other type fails here.
            Return DataContext
        End Get
    End Property

    ''' <summary>
    ''' Errors that are not one of the two validation types show their message with a callback that
    ''' moves keyboard focus to the next element.
    ''' </summary>
    Private Sub Ocorreu_Erro(ex As Exception)
        If TypeOf ex Is Validacao.Campo_Obrigatorio_Branco Then
            Tratar_Campo_Obrigatorio_Branco(ex)
        ElseIf TypeOf ex Is Validacao.Campo_Incorreto Then
            Tratar_Campo_Incorreto(ex)
        Else
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing,
                           Sub() MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "", TextAlignment.Center, False, True, False)
        End If
    End Sub

    Private Sub Tratar_Campo_Obrigatorio_Branco(ex As Validacao.Campo_Obrigatorio_Branco)
        Dim Mensagem_Erro As String
        Dim Controle As UIElement = Nothing

        Mensagem_Erro = ex.Message

        ' Field names must match exactly. An unmatched name leaves Controle as Nothing, so no
        ' field is marked and the dialog gets no control. For example, "Cliente" sets the message
        ' on Text_Cliente and passes that control.
        Select Case ex.Nome_Campo
            Case "Filial"
                Text_Filial.Mensagem_Erro = Mensagem_Erro
                Controle = Text_Filial
            Case "Cliente"
                Text_Cliente.Mensagem_Erro = Mensagem_Erro
                Controle = Text_Cliente
            Case "Pontos a converter"
                Pontos_Converter.Mensagem_Erro = Mensagem_Erro
                Controle = Pontos_Converter
        End Select

        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem_Erro, Controle, Nothing)
    End Sub

    Private Sub Tratar_Campo_Incorreto(ex As Validacao.Campo_Incorreto)
        Dim Mensagem_Erro As String
        Dim Controle As UIElement = Nothing

        Mensagem_Erro = ex.Message

        ' Only the points field is mapped for incorrect values. Any other name gives a dialog with
        ' no control.
        Select Case ex.Nome_Campo
            Case "Pontos a converter"
                Pontos_Converter.Mensagem_Erro = Mensagem_Erro
                Controle = Pontos_Converter
        End Select

        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem_Erro, Controle, Nothing)
    End Sub

    Private Sub Gerou_Credito_Concluido()
        ' Shows the success message and passes Text_Filial to the dialog, where the error path
        ' passes Nothing.
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Crédito gerado com sucesso.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Text_Filial,
                       Nothing, "", TextAlignment.Center, False, True, False)
    End Sub

    ''' <summary>
    ''' Click only clears the error marks set by the handlers above. Any further action comes from
    ''' the button's bound Command.
    ''' </summary>
    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click
        Funcoes.Limpa_Mensagens_Erro(Me)
    End Sub

    Private Sub B_Confirmar_Click(sender As Object, e As RoutedEventArgs) Handles B_Confirmar.Click
        ' F2 calls the Command directly without raising Click, so a shortcut confirm leaves old
        ' error marks in place.
        Funcoes.Limpa_Mensagens_Erro(Me)
    End Sub

    Private Sub B_Verificar_Click(sender As Object, e As RoutedEventArgs) Handles B_Verificar.Click
        Funcoes.Limpa_Mensagens_Erro(Me)
    End Sub

    Private Sub Limpou()
        Text_Filial.Focus()
    End Sub

    Private Sub Verificou()
        Pontos_Converter.Focus()
    End Sub

    Private Sub Tela_Converter_Pontos_Credito_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Text_Filial.Focus()
    End Sub

    Private Sub Tela_Converter_Pontos_Credito_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Each key is honoured only when its button is enabled and its command can execute. Other
        ' keys are ignored.
        Select Case e.Key
            Case Key.F5
                If B_Limpar.IsEnabled Then Chamar_Command(B_Limpar.Command)
            Case Key.F2
                If B_Confirmar.IsEnabled Then Chamar_Command(B_Confirmar.Command)
        End Select
    End Sub

    Private Sub Chamar_Command(Comando As Input.ICommand)
        ' The command receives Nothing as its parameter in both calls.
        If Comando.CanExecute(Nothing) Then Comando.Execute(Nothing)
    End Sub

    ''' <summary>
    ''' A new search instance is built on every click. Reassigning the WithEvents field rebinds the
    ''' Terminou_Pesquisa handler to it.
    ''' </summary>
    Private Sub Busca_Produto_Composto_Clicou_Lupa() Handles Text_Cliente.Clicou_Lupa
        ' Definir a tela de pesquisa
        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca",
                                                            New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                              "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento",
                                                              "Nome", New CustomerSupplierSearchFilterView(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados",
                                                              Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Todas, New Classe_Cli_For(False, False),
                                                              Nothing, Nothing, "", Nothing)

        ' Definir se trás fotos ou não dependendo do layout inicial
        AddHandler _Pesquisa_Fornecedor.Alterou_Template, Sub(send As Object, Nome_Template As String) _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
        ' Photos are loaded only for the complete layout. The handler added above keeps this flag
        ' in step when the user switches template.
        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = _Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor"
        ' Configurar Controlador de Filtro
        With _Pesquisa_Fornecedor.Controlador.Controlador_Filtro
            ' Filters are reset first, so only the settings below apply: customers only, active
            ' ones only, three records per page.
            .Limpar_Propriedades()

            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False

            .Registros_Pagina = 3

            .Ativo = True
        End With

        ' Definir tamanho mínimo
        _Pesquisa_Fornecedor.MinHeight = 432
        _Pesquisa_Fornecedor.MinWidth = 908

        ' Captured as locals so the animation callbacks use this owner and panel when they finish.
        Dim Owner As Window = Janela_Responsavel
        Dim Panel As FrameworkElement = Me

        ' Height animates from its current value to 432. The callback then fixes Height at that
        ' value, so the panel keeps that height after the animation ends.
        Modulo_Animacoes.Animar_Altura(Panel, CInt(Panel.ActualHeight), CInt(_Pesquisa_Fornecedor.MinHeight), Nothing, 100, 0,
                                       Sub()
                                           Panel.Height = _Pesquisa_Fornecedor.MinHeight
                                           ' The owner window is resized only when it is a
                                           ' JaltaRioJanela_Host. Any other owner keeps its
                                           ' size.
                                           If TypeOf Owner Is JaltaRioJanela_Host Then
                                               Owner.Width = _Pesquisa_Fornecedor.MinWidth
                                           End If
                                       End Sub, False)

        ' The width animation's callback opens the search hidden at zero opacity, then fades it
        ' in. It also fixes Width at 908 and, for a host window, sets the owner's height.
        Modulo_Animacoes.Animar_Largura(Panel, CInt(Panel.ActualWidth), CInt(_Pesquisa_Fornecedor.MinWidth), Nothing, 100, 0,
                                        Sub()
                                            _Pesquisa_Fornecedor.Opacity = 0
                                            _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Pontos_Converter, Text_Cliente.Text, New Thickness(10, 50, 10, 50), Text_Cliente, False, True, True, True, True)
                                            JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Fornecedor, 100, 0, Nothing, True)
                                            Panel.Width = _Pesquisa_Fornecedor.MinWidth
                                            If TypeOf Owner Is JaltaRioJanela_Host Then
                                                Owner.Height = _Pesquisa_Fornecedor.MinHeight
                                            End If
                                        End Sub, False)
    End Sub

    ''' <summary>
    ''' Fires with Cancelado True or a Nothing entity when the search ends without a choice.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa
        ' Fechar tela de busca
        Dim Janela As Window = Janela_Responsavel
        Dim Panel As FrameworkElement = Me

        ' The panel shrinks back before the cancel check, so it returns to Tela_Raiz's minimum
        ' size whether or not a record was chosen.
        Modulo_Animacoes.Animar_Altura(Panel, CInt(Panel.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0, Sub() Panel.Height = Tela_Raiz.MinHeight, True)
        Modulo_Animacoes.Animar_Largura(Panel, CInt(Panel.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0, Sub() Panel.Width = Tela_Raiz.MinWidth, True)

        ' Retornar se foi cancelado ou se é nulo
        If Cancelado Or Entidade_Selecionada Is Nothing Then Return

        'Selecionar
        ViewModel.Detalhe_Cli_For.Preenchendo_Manual = True

        ' These assignments happen while Preenchendo_Manual is True. The flag is reset only after
        ' all three are set, so anything reacting to it sees the key, code and name together.
        ViewModel.Detalhe_Cli_For.Chave_Primaria = Entidade_Selecionada.Ordem
        ViewModel.Detalhe_Cli_For.Chave_Unica = Entidade_Selecionada.Codigo
        ViewModel.Detalhe_Cli_For.Detalhe = Entidade_Selecionada.Nome

        ViewModel.Detalhe_Cli_For.Preenchendo_Manual = False
    End Sub
End Class
