' An abstract WPF window that asks for an employee and password before a movement is allowed to go
' ahead. The constructor binds the window to a new Classe_Liberar_Movimento and shows the message
' from the incoming event args. The employee can be picked through a search panel opened from the
' magnifier, and the choice is written into Controlador.Detalhe_Funcionario. Both release buttons
' (or F2/F3) copy the password, call Controlador.Validar, run the subclass hook and close; a
' validation error shows a dialog and puts focus on the failing field instead.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Ambiente
Imports JaltaRio_Funcoes

Public MustInherit Class Tela_Liberar_Movimento
    Private WithEvents _Dialogo_Confirmar_Liberar_Venda As Dialogo
    ''' <summary>
    ''' Declared WithEvents so Terminou_Pesquisa reaches the handler below; it is replaced with a
    ''' new instance on every magnifier click, and VB moves the event hookup to the new instance.
    ''' </summary>
    Private WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

    ''' <summary>
    ''' Kept from the constructor so the back button can set Cancelar on the same args object the
    ''' caller passed in.
    ''' </summary>
    Private Args As Movimento_Validar_EventArgs

    Public Property Controlador As Classe_Liberar_Movimento = New Classe_Liberar_Movimento()

    Sub New(ByVal e As Movimento_Validar_EventArgs)
        Me.InitializeComponent()

        ' Bindings in the window resolve against Controlador, so this is set before anything else
        ' reads or writes bound fields.
        Me.DataContext = Controlador

        ' A missing or whitespace-only message collapses the text block so it takes no space,
        ' instead of showing an empty line.
        If String.IsNullOrWhiteSpace(e.Mensagem) Then
            Mensagem.Visibility = Windows.Visibility.Collapsed
        Else
            Mensagem.Text = e.Mensagem
        End If

        Args = e
    End Sub

    ''' <summary>
    ''' Subclass hooks, called only after Controlador.Validar returns without throwing and just
    ''' before the window closes.
    ''' </summary>
    Protected MustOverride Sub Liberado()
    Protected MustOverride Sub Liberado_Venda()

    Private Sub _Pesquisa_Funcionarios_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Funcionarios.Terminou_Pesquisa
        ' The shrink animations run before the cancel and null checks, so the window returns to
        ' the root's minimum size however the search ended.
        Modulo_Animacoes.Animar_Altura(Me, Me.ActualHeight, Me.Tela_Raiz_Liberar_Movimento.MinHeight, Nothing, 100, 0, Sub() Me.Height = Me.Tela_Raiz_Liberar_Movimento.MinHeight, True)
        Modulo_Animacoes.Animar_Largura(Me, Me.ActualWidth, Me.Tela_Raiz_Liberar_Movimento.MinWidth, Nothing, 100, 0, Sub() Me.Width = Me.Tela_Raiz_Liberar_Movimento.MinWidth, True)

        If Cancelado Then
            Exit Sub
        End If

        If Entidade_Selecionada Is Nothing Then
            Exit Sub
        End If

        ' Ordem goes to Valor_Salvar, Codigo to Valor_Chave and Apelido to Valor_Detalhe, all
        ' written while Desabilita_Buscas is True and followed by resetting it to False.
        With Controlador.Detalhe_Funcionario
            .Desabilita_Buscas = True


            .Valor_Salvar = Entidade_Selecionada.Ordem
            .Valor_Chave = Entidade_Selecionada.Codigo

            .Valor_Detalhe = Entidade_Selecionada.Apelido
            .Desabilita_Buscas = False
        End With
    End Sub

    Private Sub B_Liberar_Click() Handles B_Liberar.Click

        Dim Mensagem As String = ""
        ' Focus falls back to the button when the error does not name a known field.
        Dim Controle_Foco As Windows.Controls.Control = B_Liberar

        ' On success Exit Sub skips the dialog below; an exception from Validar, Liberado or Close
        ' lands in a catch and leaves the window open.
        Try
            Controlador.Senha_Funcionario = Senha.Password

            Controlador.Validar()

            Me.Liberado()

            Me.Close()

            Exit Sub
        Catch ex_Campo_Obrigatorio As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            Mensagem = ex_Campo_Obrigatorio.Message

            Select Case ex_Campo_Obrigatorio.Nome_Campo
                Case "Funcionário"
                    Controle_Foco = Funcionario
                    Funcionario.Mensagem_Erro = ex_Campo_Obrigatorio.Message
                Case "Senha"
                    Controle_Foco = Senha
            End Select

        Catch ex_Campo_Incorreto As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            Mensagem = ex_Campo_Incorreto.Message

            Select Case ex_Campo_Incorreto.Nome_Campo
                Case "Senha"
                    Controle_Foco = Senha
                Case "Funcionário"
                    Controle_Foco = Funcionario
                    Funcionario.Mensagem_Atencao = ex_Campo_Incorreto.Message
            End Select

        Catch ex As Exception
            ' Any other exception only shows its message, with no field marked and focus on the
            ' button.
            Mensagem = ex.Message
        End Try

        Dialogo_Modal.Mostrar("Atenção", Mensagem, Controle_Foco, Nothing, Nothing, False, "OK")
    End Sub

    Private Sub B_Liberar_Venda_Click() Handles B_Liberar_Venda.Click

        ' Only a "Não" result stops here; any other return value goes on to validation.
        If Dialogo_Modal.Mostrar("Atenção", "Deseja realmente liberar essa venda? Todas as permissões do usuário informado serão carregadas.",
                               B_Liberar_Venda, (New String() {"Sim ", "Não"}), (New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}), False, "Não") = "Não" Then Exit Sub



        ' From here the flow matches B_Liberar_Click, except that it calls Liberado_Venda.
        Dim Mensagem As String = ""
        Dim Controle_Foco As Windows.Controls.Control = B_Liberar_Venda

        Try
            Controlador.Senha_Funcionario = Senha.Password

            Controlador.Validar()

            Me.Liberado_Venda()

            Me.Close()

            Exit Sub
        Catch ex_Campo_Obrigatorio As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            Mensagem = ex_Campo_Obrigatorio.Message

            Select Case ex_Campo_Obrigatorio.Nome_Campo
                Case "Funcionário"
                    Controle_Foco = Funcionario
                    Funcionario.Mensagem_Erro = ex_Campo_Obrigatorio.Message
                Case "Senha"
                    Controle_Foco = Senha
            End Select

        Catch ex_Campo_Incorreto As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            Mensagem = ex_Campo_Incorreto.Message

            Select Case ex_Campo_Incorreto.Nome_Campo
                Case "Senha"
                    Controle_Foco = Senha
                Case "Funcionário"
                    Controle_Foco = Funcionario
                    Funcionario.Mensagem_Atencao = ex_Campo_Incorreto.Message
            End Select

        Catch ex As Exception
            Mensagem = ex.Message
        End Try

        Dialogo_Modal.Mostrar("Atenção", Mensagem, Controle_Foco, Nothing, Nothing, False, "OK")
    End Sub

    Private Sub Funcionario_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Funcionario.Clicou_Lupa
        ' The text currently typed in Funcionario is passed to Abrir_Selecao further down.
        _Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "",
                                                                                                           "Estilo_Borda_Externa_Movimento",
                                                                                                           "Nome",
                                                                                                            New Tela_Funcionarios_Busca_Filtro, Nothing, Nothing, False, False, Nothing,
                                                                                                            "",
                                                                                                            "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Visual_Pos, New Classe_Funcionarios(False, False),
                                                                                                            Nothing, Nothing, "", Nothing)


        AddHandler _Pesquisa_Funcionarios.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                                ' Photos are searched only while the
                                                                ' "Busca_Completa_Funcionarios" template is active;
                                                                ' switching to either other template turns them off.
                                                                _Pesquisa_Funcionarios.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
                                                            End Sub

        ' The same margin of 100 is used for both grow animations and for Exibir, so the panel
        ' fits the size the window grows to.
        Dim Margem_Padrao As Integer = 100

        Modulo_Animacoes.Animar_Altura(Me, Me.ActualHeight, _Pesquisa_Funcionarios.Altura_Minima, Nothing, Margem_Padrao, 0, Sub() Me.Height = _Pesquisa_Funcionarios.Altura_Minima, False)
        ' The panel is opened only in the width animation's completion callback, at opacity 0, and
        ' Exibir then shows it.
        Modulo_Animacoes.Animar_Largura(Me, Me.ActualWidth, _Pesquisa_Funcionarios.Largura_Minima, Nothing, Margem_Padrao, 0,
                                        Sub()
                                            _Pesquisa_Funcionarios.Opacity = 0
                                            _Pesquisa_Funcionarios.Abrir_Selecao(Tela_Raiz_Liberar_Movimento, Tela_Em_Si_Liberar_Movimento, Senha, Funcionario.Text, New Thickness(0, 0, 0, 0), Funcionario, False, True, True, True, True)
                                            _Pesquisa_Funcionarios.Exibir(Margem_Padrao, 0, Nothing, True)

                                            Me.Width = _Pesquisa_Funcionarios.Largura_Minima
                                        End Sub, False)
    End Sub


    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Marks the request as refused on the shared args before closing, so the caller can tell a
        ' cancel apart from a release.
        Args.Cancelar = True

        Me.Close()
    End Sub


    Private Sub Tela_Liberar_Movimento_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Handled starts as True and is reset in Case Else, so keys other than F2, F3 and Escape
        ' keep routing; each shortcut acts only while its button is enabled.
        e.Handled = True

        Select Case e.Key
            Case System.Windows.Input.Key.F2
                If B_Liberar.IsEnabled Then B_Liberar_Click()
            Case System.Windows.Input.Key.F3
                If B_Liberar_Venda.IsEnabled Then B_Liberar_Venda_Click()
            Case System.Windows.Input.Key.Escape
                If B_Voltar.IsEnabled Then B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Liberar_Movimento_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method keeps its value for this window, so if Loaded fires
        ' again, focus is not moved a second time.
        Static Primeiro_Foco As Boolean = False
        If Primeiro_Foco Then Exit Sub
        Primeiro_Foco = True
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub
End Class
