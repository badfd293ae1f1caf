' Code-behind for a WPF screen that prints a credit card receivables report filtered by branch,
' card administrator, seller and a date range, with the data kept in a Classe_Cartoes_Relatorios
' controller bound as DataContext. The constructor seeds the controller's branch with the current
' branch. Printing, by button or Ctrl+P, calls Pesquisar_Cartoes and maps validation exceptions to
' the failing field's error message and focus. When the controller raises Pesquisa_Concluida, the
' report is opened behind a waiting spinner. The magnifier clicks move focus from branch to
' administrator to seller to the start date. The seller search is built on each click, and the
' screen animates its own size up before that search opens and back down when it ends.
#Region "Imports"

Imports S9_Telas.S9_Validacao_Excecoes
Imports S9_Telas.S9_Validacao
Imports S9_Telas.S9_Mensagens
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Ambiente
Imports JaltaRio_Funcoes

#End Region

Public Class Tela_Relatorio_Contas_Receber_Cartao_Credito_Vendedor

#Region "Variaveis"

    ''' <summary>
    ''' Duration handed, through CInt, to every height and width animation here and to the seller
    ''' search's Exibir call, so one value paces the whole transition.
    ''' </summary>
    Dim Tempo As Decimal = 100

#End Region


#Region "enumeradores"

    ''' <summary>
    ''' WithEvents is what lets Controlador_Pesquisa_Concluida attach through Handles; the same
    ''' instance is the DataContext and owns the branch, administrator and seller details read by
    ''' the report.
    ''' </summary>
    Dim WithEvents Controlador As New Classe_Cartoes_Relatorios

    ''' <summary>
    ''' WithEvents makes each new search assigned in the seller magnifier handler take over the
    ''' Terminou_Pesquisa subscription, so the handler always listens to the latest instance.
    ''' </summary>
    Private WithEvents _Pesquisa_Vendedores As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)


#End Region

#Region "Load e Definições Iniciais"

    Public Sub New()
        InitializeComponent()
        ' Desabilita_Buscas is raised while the key, description and save values are written and
        ' lowered afterwards, the same guard used when a seller is picked.
        Controlador.Detalhe_Filial.Desabilita_Buscas = True
        Controlador.Detalhe_Filial.Valor_Chave = CInt(Ambiente.Filial_Atual.Instancia.Codigo)
        Controlador.Detalhe_Filial.Valor_Detalhe = Ambiente.Filial_Atual.Instancia.Nome
        Controlador.Detalhe_Filial.Valor_Salvar = Ambiente.Filial_Atual.Instancia.Ordem
        Controlador.Detalhe_Filial.Desabilita_Buscas = False
        ' The DataContext is set only after the branch is seeded, so the first binding pass
        ' already shows the current branch.
        Me.DataContext = Controlador
    End Sub

    Private Sub Tela_Relatorio_Contas_Receber_Cartao_Credito_Vendedor_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ' A Static local in an instance method lives per screen instance, so focus goes to the
        ' branch field only on the first Loaded, even if Loaded fires again later.
        Static _loadFocusDone As Boolean = False
        If _loadFocusDone Then Exit Sub
        _loadFocusDone = True
        Text_Filial_Cartao_Credito.Focus()
    End Sub

#End Region


#Region "Botões"

    ''' <summary>
    ''' The handler takes no parameters so Me_KeyDown can call it directly for Ctrl+P.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles BtnImprimir.Click
        ' Stays Nothing when the exception names a field not matched below, so the dialog opens
        ' without a control to focus.
        Dim Controle_Focado As Object = Nothing
        Try
            Controlador.Pesquisar_Cartoes()
            ' Reached only if Pesquisar_Cartoes returned without throwing; the log text carries
            ' the display name of the selected Tipo_Receber_Recebidos enum value.
            Dim _LOG_Descricao As String = "Imprimiu relatório - " & (Ler_Nome(CType(Controlador.Tipo_Receber_Recebidos, [Enum])))
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.RELATORIOS, S9_Classe_Dados.Util.Log.Enum.Telas.RELATORIO_CARTOES_RECEBER_CREDITO, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.IMPRIMIR, _LOG_Descricao)

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Field names are matched as exact strings; an unmatched name still gets the dialog
            ' but no inline error marker.
            Select Case ex.Nome_Campo
                Case "Filial"
                    Controle_Focado = Text_Filial_Cartao_Credito
                    Text_Filial_Cartao_Credito.Mensagem_Erro = ex.Message

                Case "Data Inicial"
                    Controle_Focado = DatePicker_Emissao_De
                    DatePicker_Emissao_De.Mensagem_Erro = ex.Message

                Case "Data Final"
                    Controle_Focado = DatePicker_Emissao_Ate
                    DatePicker_Emissao_Ate.Mensagem_Erro = ex.Message

            End Select
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz,
                                     Tela_Em_Si,
                                     "Atenção",
                                     ex.Message,
                                     Tipo_Tamanho_Dialogo:=S9_Funcoes.Tamanhos_Dialogo_Modal.G,
                                     Controle_Botao_Inicial_Foco:=Controle_Focado)
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            Select Case ex.Nome_Campo
                ' "Filial Acesso" is the only incorrect-value case handled, and it is reported on
                ' the branch field.
                Case "Filial Acesso"
                    Controle_Focado = Text_Filial_Cartao_Credito
                    Text_Filial_Cartao_Credito.Mensagem_Erro = ex.Message
            End Select
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz,
                                      Tela_Em_Si,
                                      "Atenção",
                                      ex.Message,
                                      Tipo_Tamanho_Dialogo:=S9_Funcoes.Tamanhos_Dialogo_Modal.G,
                                      Controle_Botao_Inicial_Foco:=Controle_Focado)
        Catch ex As Exception
            ' Any other failure shows a plain "Erro" dialog with no field marked and no focus
            ' target.
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz,
                         Tela_Em_Si,
                         "Erro",
                         ex.Message)
        End Try
    End Sub

#End Region

#Region "Pesquisa"

    ''' <summary>
    ''' Runs when the controller raises Pesquisa_Concluida, either with the exception that stopped
    ''' the search or with data ready to print.
    ''' </summary>
    Private Sub Controlador_Pesquisa_Concluida(ByVal sender As Object, ByVal e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        e.Handled = True

        ' On failure the message is shown, and its callback moves focus to the next element once
        ' the dialog closes; no report is opened.
        If e.Exception IsNot Nothing Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz,
                                      Tela_Em_Si,
                                      "Atenção",
                                      e.Exception.Message,
                                      Tipo_Tamanho_Dialogo:=S9_Funcoes.Tamanhos_Dialogo_Modal.G,
                                      CallBack:=Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)))
            Exit Sub
        End If
        ' A spinner is displayed while the report is prepared; the work inside its lambda is
        ' posted back through the Dispatcher, so Abrir_Relatorio runs on the UI thread and the
        ' background task only queues it.
        Dim Espera As New S9_Funcoes.Espera_Circular()
        Modulo_Animacoes.Exibir_Tela(Espera,
                                     Tela_Raiz,
                                     Tela_Em_Si,
                                     False,
                                     300,
                                     0,
                                     True,
                                     Async Sub()
                                         Await Task.Run(Sub()
                                                            Me.Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                                                                         ' Assigned before Abrir_Relatorio is called, so the
                                                                                                         ' value is already in place when the report opens.
                                                                                                         S9_Classes.Relatorio.Retorno_Foco = BtnImprimir
                                                                                                         Controlador.Abrir_Relatorio()
                                                                                                     End Sub))
                                                        End Sub)
                                     End Sub,
                                     Nothing,
                                     True,
                                     Nothing)
    End Sub

#End Region

#Region "Teclado"

    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Every key starts as handled and is released below unless it is Ctrl+P or Escape, so
        ' ordinary typing still reaches the fields.
        e.Handled = True
        Dim ctrl As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        Select Case e.Key
            Case Key.P
                If ctrl Then
                    ' Ctrl+P on a disabled print button is still swallowed, but nothing happens.
                    If BtnImprimir.IsEnabled Then
                        btnImprimir_Click()
                    End If
                Else
                    ' A plain P without Ctrl is passed on so it can be typed.
                    e.Handled = False
                End If
            Case Key.Escape
                ' Escape always closes the screen, whichever control has focus.
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False

        End Select
    End Sub

#End Region

#Region "Filial"

    ''' <summary>
    ''' The administrator field passed here and the start date passed by the seller search form the
    ''' focus chain branch, administrator, seller, start date; the current text seeds the search,
    ''' and Controle_Retorno is the branch field itself.
    ''' </summary>
    Private Sub Filial_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Filial_Cartao_Credito.Clicou_Lupa
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz,
                                                      Tela_Em_Si,
                                                      "Filiais - Busca",
                                                      Text_Administradora_Cartao_Credito_Vendedor,
                                                       Nothing,
                                                       DirectCast(Text_Filial_Cartao_Credito, JaltaRioControls.JaltaRioTextBox).Text,
                                                       Descricao_Expander:="",
                                                       Margem_Tela:=New Thickness(10, 50, 10, 50),
                                                       Controle_Retorno:=Text_Filial_Cartao_Credito)
    End Sub

#End Region

#Region "Adm Cartao"


    Private Sub Text_Administradora_Cartao_Credito_Vendedor_Clicou_Lupa(
                                                sender As Object,
                                                e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Administradora_Cartao_Credito_Vendedor.Clicou_Lupa
        ' Where_Extra limits the lookup to administrators whose Inativo flag is False.
        Controlador.Detalhe_Adm_Cartao.Selecionar(Tela_Raiz,
                                                Tela_Em_Si,
                                                "Administradoras - Busca",
                                                Text_Vendedor_Cartao_Credito_Vendedor,
                                                 Nothing,
                                                 DirectCast(Text_Administradora_Cartao_Credito_Vendedor, JaltaRioControls.JaltaRioTextBox).Text,
                                                 Where_Extra:=Function(F) F.Inativo = False,
                                                 Descricao_Expander:="",
                                                 Margem_Tela:=New Thickness(10, 50, 10, 50),
                                                 Controle_Retorno:=Text_Administradora_Cartao_Credito_Vendedor)
    End Sub

#End Region

#Region "VENDEDOR"


    Private Sub Text_Vendedor_Cartao_Credito_Vendedor_Clicou_Lupa(
                                               sender As Object,
                                               e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Vendedor_Cartao_Credito_Vendedor.Clicou_Lupa

        ' A fresh search window is built on every click, offering three templates from simple to
        ' complete, with Classe_Funcionarios as its controller.
        _Pesquisa_Vendedores = New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca",
                                                                                                 {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro",
                                                                                                 "Nome",
                                                                                                 New Tela_Funcionarios_Busca_Filtro,
                                                                                                 Nothing,
                                                                                                 Nothing,
                                                                                                 False,
                                                                                                 False,
                                                                                                 Nothing,
                                                                                                 "",
                                                                                                 "Últimos Acessados",
                                                                                                 Nothing,
                                                                                                 True,
                                                                                                 Nothing,
                                                                                                 False,
                                                                                                 Ambiente.Versao_Shop.Enterprise,
                                                                                                 New Classe_Funcionarios(False, False),
                                                                                                 Nothing,
                                                                                                 Nothing,
                                                                                                 "",
                                                                                                 Nothing)

        ' Photos are fetched only while the complete template is active; switching to any other
        ' template turns them off again.
        AddHandler _Pesquisa_Vendedores.Alterou_Template,
            Sub(send As Object, Nome_Template As String)
                _Pesquisa_Vendedores.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
            End Sub

        ' The filter keeps sellers only, excluding technicians and mixed roles, and pages three
        ' records at a time.
        With _Pesquisa_Vendedores.Controlador.Controlador_Filtro
            .Todos_Vendedor_Tecnico = False
            .Tecnico = False
            .Vendedor = True
            .Vendedor_Tecnico = False
            .Registros_Pagina = 3
        End With

        ' These minimums are the target size this screen grows to before the search is shown, 908
        ' wide by 432 high.
        _Pesquisa_Vendedores.MinHeight = 432
        _Pesquisa_Vendedores.MinWidth = 908
        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me
        ' Height and width animations start together; this height callback pins the final Height
        ' and, for a host window, widens it to the search's width.
        Modulo_Animacoes.Animar_Altura(
            Elemento,
            CInt(Elemento.ActualHeight),
            CInt(_Pesquisa_Vendedores.MinHeight),
            Tempo:=CInt(Tempo), Tamanho_Final_CallBack:=
            Sub()
                Elemento.Height = _Pesquisa_Vendedores.MinHeight
                ' The window is resized only when it is a JaltaRioJanela_Host.
                If (TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host) Then
                    Janela.Width = _Pesquisa_Vendedores.MinWidth
                End If
            End Sub)

        ' Only the width animation's completion opens the search, so the panel appears after the
        ' screen has reached its target width.
        Modulo_Animacoes.Animar_Largura(
            Elemento,
            CInt(Elemento.ActualWidth),
            CInt(_Pesquisa_Vendedores.MinWidth),
            Tempo:=CInt(Tempo),
            Tamanho_Final_CallBack:=Sub()
                                        ' Opacity is zeroed before Abrir_Selecao, and Exibir is
                                        ' then called with the same Tempo used for the resize.
                                        _Pesquisa_Vendedores.Opacity = 0
                                        _Pesquisa_Vendedores.Abrir_Selecao(Tela_Raiz,
                                                        Tela_Em_Si,
                                                        DatePicker_Emissao_De,
                                                        Text_Vendedor_Cartao_Credito_Vendedor.Text,
                                                        Padding_Raiz:=New Thickness(10, 50, 10, 50),
                                                        Retorno_Foco_Cancelamento:=Text_Vendedor_Cartao_Credito_Vendedor)
                                        _Pesquisa_Vendedores.Exibir(CInt(Tempo))
                                        Elemento.Width = _Pesquisa_Vendedores.MinWidth
                                        If (TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host) Then
                                            Janela.Height = _Pesquisa_Vendedores.MinHeight
                                        End If
                                    End Sub)
    End Sub

    ''' <summary>
    ''' Runs on both selection and cancel; the shrink back to Tela_Raiz's minimum size happens first
    ''' in every case, and the host window size set on opening is not changed here.
    ''' </summary>
    Private Sub _Pesquisa_Funcionarios1_Terminou_Pesquisa(Cancelado As Boolean,
                                                                Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedores.Terminou_Pesquisa
        Dim Elemento As FrameworkElement = Me
        Modulo_Animacoes.Animar_Altura(
            Elemento,
            CInt(Elemento.ActualHeight),
            CInt(Tela_Raiz.MinHeight),
            Nothing,
            CInt(Tempo),
            0,
            Sub()
                Elemento.Height = Tela_Raiz.MinHeight
            End Sub,
            True)
        Modulo_Animacoes.Animar_Largura(
            Elemento,
            CInt(Elemento.ActualWidth),
            CInt(Tela_Raiz.MinWidth),
            Nothing,
            CInt(Tempo),
            0,
            Sub()
                Elemento.Width = Tela_Raiz.MinWidth
            End Sub,
            True)
        ' A cancelled search or a finished one with no entity leaves the previous seller
        ' untouched.
        If (Cancelado) Then Exit Sub
        If Entidade_Selecionada Is Nothing Then Exit Sub

        ' The seller is stored as Ordem for saving, Codigo as key and Apelido, not Nome, as the
        ' displayed text, inside the same Desabilita_Buscas guard used for the branch.
        With Controlador.Detalhe_Vendedor
            .Desabilita_Buscas = True
            .Valor_Salvar = Entidade_Selecionada.Ordem
            .Valor_Chave = Entidade_Selecionada.Codigo
            .Valor_Detalhe = Entidade_Selecionada.Apelido
            .Desabilita_Buscas = False
        End With

    End Sub

#End Region

#Region "Ajudas"

    Private Sub B_Ajuda_Cartoes_Recebidos_Vendedor_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Cartoes_Recebidos_Vendedor.MouseUp
        ' Per-instance Static popup: a new one is created and shown only when none exists or the
        ' last one is closed, so repeated clicks while it is open do nothing.
        Static _receberHelpPopup As Ajuda_Receber_Recebidos_Vendedor
        If _receberHelpPopup Is Nothing OrElse _receberHelpPopup.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _receberHelpPopup = New Ajuda_Receber_Recebidos_Vendedor
            _receberHelpPopup.Mostrar(Me, B_Ajuda_Cartoes_Recebidos_Vendedor)
        End If
    End Sub
    Private Sub B_Ajuda_Filial_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Filial.MouseUp
        ' Same pattern as the receivables help, with its own popup and anchor.
        Static _filialHelpPopup As Ajuda_Filial_Recebiveis_Cartao
        If _filialHelpPopup Is Nothing OrElse _filialHelpPopup.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _filialHelpPopup = New Ajuda_Filial_Recebiveis_Cartao
            _filialHelpPopup.Mostrar(Me, B_Ajuda_Filial)
        End If
    End Sub

#End Region

End Class
