' Drives a report screen for purchases by supplier: the user fills filter fields bound to
' Controlador, picks values through lookup dialogs, and prints with the button or Ctrl+P. Printing
' calls Controlador.Pesquisar_Compras, writes a log entry, and turns validation exceptions into an
' error mark on the matching field plus an alert dialog. When Controlador raises
' Pesquisa_Concluida, the screen either shows the error or shows the waiting screen and opens the
' report on the UI thread. Each lookup is given the next field in a fixed chain, and the supplier
' lookup builds its own search window and copies the chosen record into
' Controlador.Detalhe_Fornecedor.
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Recursos
Imports S9_Utilitarios_Dados

Partial Public Class Tela_Rel_Compras_Fornecedor

#Region " Controladores "

    ''' <summary>
    ''' Every handler on this screen uses this one instance, and New sets it as DataContext, so
    ''' bindings and code read the same filter state. Shadows hides a base member of the same name,
    ''' and WithEvents lets Pesquisa_Concluida be handled below.
    ''' </summary>
    Public Shadows WithEvents Controlador As New Classe_Compras_Por_Fornecedor_Relatorio
    ''' <summary>
    ''' A single waiting-screen instance, reused each time a completed search is shown.
    ''' </summary>
    Dim Tela_Espera As New Espera_Circular

    ''' <summary>
    ''' A new instance is assigned on every supplier lookup. Because the field is WithEvents, the
    ''' Terminou_Pesquisa handler moves to each new instance without an explicit AddHandler.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

#End Region

#Region " Botões da Tela "

    ''' <summary>
    ''' Takes no parameters so the Ctrl+P shortcut in KeyDown can call it directly.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        Dim Os_Controles As Object = Nothing
        Dim Mensagem As String

        Mensagem = ""

        Try

            Controlador.Pesquisar_Compras()

            'Log
            Dim Obs_Log = "Imprimiu relatório - " & Ex_Enumeradores.Ler_Nome(Controlador.Tipo_Relatorio)
            ' Reached only when Pesquisar_Compras returns without throwing. The note carries the
            ' enum name of Tipo_Relatorio, so the log shows which report type was printed.
            Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Movimento, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_Rel_Compras_Por_Fornecedor, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimir_Relatorio, Obs_Log)
            'FimLog

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Each known field name selects the control that receives the error text and is handed
            ' to the dialog. For a name not listed, Os_Controles stays Nothing and Mensagem stays
            ' empty.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    Os_Controles = Dtp_Inicio
                    Dtp_Inicio.Mensagem_Erro = ex.Message
                    Mensagem = ex.Message
                Case "Data Final"
                    Os_Controles = Dtp_Fim
                    Dtp_Fim.Mensagem_Erro = ex.Message
                    Mensagem = ex.Message
            End Select
            Dim Dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Os_Controles, False, "", True, False)
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            ' Only "Filial Acesso" is mapped, to Text_Filial.
            Select Case ex.Nome_Campo
                Case "Filial Acesso"
                    Os_Controles = Text_Filial
                    Text_Filial.Mensagem_Erro = ex.Message
                    Mensagem = ex.Message
            End Select
            Dim Dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Os_Controles, False, "", True, False)
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Corporate
            ' In this branch Mensagem is never assigned; the dialog below takes ex.Message
            ' directly, and a listed field name only decides which control is marked and passed.
            Select Case ex.Nome_Campo
                Case "Novo Código"
                    Os_Controles = cbo_Trocar
                    cbo_Trocar.Mensagem_Erro = ex.Message
                Case "Classe"
                    Os_Controles = Text_Classe
                    Text_Classe.Mensagem_Erro = ex.Message
                Case "SubClasse"
                    Os_Controles = Text_SubClasse
                    Text_SubClasse.Mensagem_Erro = ex.Message
                Case "Grupo"
                    Os_Controles = Text_Grupo
                    Text_Grupo.Mensagem_Erro = ex.Message
                Case "Familia"
                    Os_Controles = Text_Familia
                    Text_Familia.Mensagem_Erro = ex.Message
                Case "Fabricante"
                    Os_Controles = Text_Fabricante
                    Text_Fabricante.Mensagem_Erro = ex.Message
                Case "Pesquisa"
                    Os_Controles = Text_Pesquisa1
                    Text_Pesquisa1.Mensagem_Erro = ex.Message
                Case "Pesquisa2"
                    Os_Controles = Text_Pesquisa2
                    Text_Pesquisa2.Mensagem_Erro = ex.Message
                Case "Pesquisa3"
                    Os_Controles = Text_Pesquisa3
                    Text_Pesquisa3.Mensagem_Erro = ex.Message
            End Select
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message,
                Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Os_Controles, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            ' Any other exception shows its message without attaching a control.
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message,
                Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        ' Marked handled before branching, so both the error path and the success path count as
        ' handled.
        e.Handled = True

        If e.Exception IsNot Nothing Then
            ' On failure the waiting screen is skipped. The callback moves focus to the next
            ' element in tab order once the dialog is done with it.
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", e.Exception.Message,
                Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno,
                Nothing, Nothing, Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' The callback given to Exibir_Tela runs with the waiting screen. Task.Run only posts the
        ' work back through Dispatcher.BeginInvoke, so Abrir_Relatorios runs on the UI thread, and
        ' the Await ends once the post is queued, not when the report finishes.
        Modulo_Animacoes.Exibir_Tela(Tela_Espera, Me.Tela_Raiz, Tela_Em_Si, False, 300, 0, True,
                                     Async Sub()
                                         Await Task.Run(Sub() Me.Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                                                                           ' Assigned before Abrir_Relatorios, so btnImprimir
                                                                                                           ' is already set on Relatorio when the report opens.
                                                                                                           Relatorio.Retorno_Foco = btnImprimir
                                                                                                           Controlador.Abrir_Relatorios()
                                                                                                       End Sub)))
                                     End Sub, Nothing, True, Nothing)

    End Sub

#End Region

#Region " Teclas de Atalho "

    Private Sub Tela_Rel_Compras_Fornecedor_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Modifiers are read from the primary keyboard device at the time the key event arrives,
        ' since KeyEventArgs carries only the key itself.
        Dim Teclou_Ctrl As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)
        Select Case e.Key
            'Imprimir relatório (Ctrl+P)
            Case Key.P
                If Teclou_Ctrl Then
                    ' A disabled print button also blocks the shortcut, so Ctrl+P cannot print
                    ' when a click could not.
                    If btnImprimir.IsEnabled Then btnImprimir_Click()
                Else
                    ' A plain P is left unhandled so it keeps routing, for example as text typed
                    ' into a field.
                    e.Handled = False
                End If

                'Fechar
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
                ' Fechar runs first, and the key is still left unhandled afterwards.
                e.Handled = False

        End Select
    End Sub

#End Region

#Region " Busca de Classes, Subclasses, Grupos e Fam. "

    ''' <summary>
    ''' All lookup handlers share one call shape: a title, the next control in a fixed chain, the
    ''' field's current text, and the field itself. The chain runs Classe, SubClasse, Grupo,
    ''' Familia, Fabricante, Pesquisa1, Pesquisa2, Pesquisa3, then btnImprimir.
    ''' </summary>
    Private Sub Text_Classe_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Text_Classe.Clicou_Lupa
        ' A default Thickness is all zeros; only the supplier lookup passes a non-zero margin.
        Dim Thickness_Retorno As New Thickness()
        Controlador.Detalhe_Classe.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Classes - Busca", Me.Text_SubClasse, Nothing, Me.Text_Classe.Text,
                            Nothing, Nothing, Nothing, "", Nothing, Nothing, Thickness_Retorno, Me.Text_Classe, False, False,
                          Estilo_Borda_Fundo_Modulos.Normal, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Text_SubClasse_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Text_SubClasse.Clicou_Lupa
        Dim Thickness_Retorno As New Thickness()
        Controlador.Detalhe_SubClasse.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Subclasses - Busca", Me.Text_Grupo, Nothing, Me.Text_SubClasse.Text,
                            Nothing, Nothing, Nothing, "", Nothing, Nothing, Thickness_Retorno, Me.Text_SubClasse, False, False,
                          Estilo_Borda_Fundo_Modulos.Normal, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Text_Grupo_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Text_Grupo.Clicou_Lupa
        Dim Thickness_Retorno As New Thickness()
        Controlador.Detalhe_Grupo.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Grupos - Busca", Me.Text_Familia, Nothing, Me.Text_Grupo.Text,
                            Nothing, Nothing, Nothing, "", Nothing, Nothing, Thickness_Retorno, Me.Text_Grupo, False, False,
                          Estilo_Borda_Fundo_Modulos.Normal, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Text_Familia_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Text_Familia.Clicou_Lupa
        Dim Thickness_Retorno As New Thickness()
        Controlador.Detalhe_Familia.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Famílias - Busca", Me.Text_Fabricante, Nothing, Me.Text_Familia.Text,
                            Nothing, Nothing, Nothing, "", Nothing, Nothing, Thickness_Retorno, Me.Text_Familia, False, False,
                          Estilo_Borda_Fundo_Modulos.Normal, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Text_Fabricante_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Text_Fabricante.Clicou_Lupa
        Dim Thickness_Retorno As New Thickness()
        Controlador.Detalhe_Fabricante.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Fabricantes - Busca", Me.Text_Pesquisa1, Nothing, Me.Text_Fabricante.Text,
                            Nothing, Nothing, Nothing, "", Nothing, Nothing, Thickness_Retorno, Me.Text_Fabricante, False, False,
                          Estilo_Borda_Fundo_Modulos.Normal, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Text_Pesquisa1_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Text_Pesquisa1.Clicou_Lupa
        Dim Thickness_Retorno As New Thickness()
        ' The title is built from Configuracao_Produto.PESQUISA_1, so it follows the configured
        ' label. For example, a label of "Cor" gives "Cor - Busca".
        Controlador.Detalhe_Pesquisa1.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, Ambiente.Configuracao_Produto.PESQUISA_1 & " - Busca", Me.Text_Pesquisa2, Nothing, Me.Text_Pesquisa1.Text,
                            Nothing, Nothing, Nothing, "", Nothing, Nothing, Thickness_Retorno, Me.Text_Pesquisa1, False, False,
                          Estilo_Borda_Fundo_Modulos.Normal, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Text_Pesquisa2_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Text_Pesquisa2.Clicou_Lupa
        Dim Thickness_Retorno As New Thickness()
        Controlador.Detalhe_Pesquisa2.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, Ambiente.Configuracao_Produto.PESQUISA_2 & " - Busca", Me.Text_Pesquisa3, Nothing, Me.Text_Pesquisa2.Text,
                            Nothing, Nothing, Nothing, "", Nothing, Nothing, Thickness_Retorno, Me.Text_Pesquisa2, False, False,
                          Estilo_Borda_Fundo_Modulos.Normal, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Text_Pesquisa3_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Text_Pesquisa3.Clicou_Lupa
        Dim Thickness_Retorno As New Thickness()
        ' The last link in the chain hands on to btnImprimir instead of another field.
        Controlador.Detalhe_Pesquisa3.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, Ambiente.Configuracao_Produto.PESQUISA_3 & " - Busca", Me.btnImprimir, Nothing, Me.Text_Pesquisa3.Text,
                            Nothing, Nothing, Nothing, "", Nothing, Nothing, Thickness_Retorno, Me.Text_Pesquisa3, False, False,
                          Estilo_Borda_Fundo_Modulos.Normal, Nothing, 0, True, True, True, "")
    End Sub

#End Region

#Region " Rotinas de Lupas "

    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        Dim Thickness_Retorno As New Thickness()
        ' Filial hands on to Text_Fornecedor, and the supplier lookup below hands on to
        ' Dtp_Inicio.
        Controlador.Detalhe_Filial.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Filiais - Busca", Me.Text_Fornecedor, Nothing, Me.Text_Filial.Text,
                              Nothing, Nothing, Nothing, "", Nothing, Nothing, Thickness_Retorno, Me.Text_Filial, False, False,
                              Estilo_Borda_Fundo_Modulos.Normal, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Fornecedor.Clicou_Lupa
        Dim Tela_Cli_Busca = New CustomerSupplierSearchFilterView()
        ' The save and clear buttons of the filter view are hidden. Hidden keeps their layout
        ' space, unlike Collapsed.
        Tela_Cli_Busca.B_Gravar.Visibility = Visibility.Hidden
        Tela_Cli_Busca.B_Limpar.Visibility = Visibility.Hidden
        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(
                    "Fornecedores - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                    "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento",
                     "Nome", Tela_Cli_Busca, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                     Versao_Shop.Todas, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)
        ' Attached to the new instance on each click. Pesquisar_Fotos is True only while the
        ' complete template is active, so switching to the simple or medium layout turns it off.
        AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send, Nome_Template)
                       _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
                   End Sub
        ' The handler only reacts to later template changes, so the starting layout is applied
        ' here. For example, a Layout_Inicial of "Busca_Media_CliFor" gives False.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

        With _Pesquisa_Cliente.Controlador.Controlador_Filtro
            ' Cleared first so values left from an earlier search do not mix with the flags set
            ' below.
            .Limpar_Propriedades()
            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            ' Of the six type flags set here, only Tipo_Fornecedor is True, so the search is
            ' limited to suppliers.
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With

        ' Dtp_Inicio is passed as the next control, and the window gets a 30-unit left and right
        ' margin and a 40-unit top and bottom margin.
        _Pesquisa_Cliente.Abrir_Selecao(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Dtp_Inicio, Me.Text_Fornecedor.Text,
                                            New Thickness(30, 40, 30, 40), Me.Text_Fornecedor, False, True,
                                            True, True, True)

    End Sub

    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa
        ' Both a cancelled search and an empty selection leave Detalhe_Fornecedor unchanged.
        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub
        With Controlador
            ' The three values are written while Desabilita_Buscas is True, and the flag is reset
            ' only after all three are set, so keep any new assignment inside this bracket.
            .Detalhe_Fornecedor.Desabilita_Buscas = True
            .Detalhe_Fornecedor.Valor_Salvar = Entidade_Selecionada.Ordem
            .Detalhe_Fornecedor.Valor_Chave = Entidade_Selecionada.Codigo
            .Detalhe_Fornecedor.Valor_Detalhe = Entidade_Selecionada.Nome
            .Detalhe_Fornecedor.Desabilita_Buscas = False
        End With
    End Sub

#End Region

#Region " Construtores "

    Public Sub New()
        InitializeComponent()
        ' Set right after InitializeComponent, so the XAML bindings resolve against Controlador.
        Me.DataContext = Controlador
    End Sub

    Private Sub Tela_Rel_Compras_Fornecedor_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method is kept per instance. Loaded can fire again when
        ' the screen re-enters the visual tree, but Text_Filial gets focus only the first time.
        Static Executado As Boolean = False
        If Executado = True Then Exit Sub
        Executado = True

        With Me
            .Text_Filial.Focus()
        End With

    End Sub


#End Region

End Class
