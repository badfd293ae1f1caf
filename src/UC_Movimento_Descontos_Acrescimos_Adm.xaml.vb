' A WPF user control for a supervisor to release higher discount or surcharge limits inside a
' parent movement control. It shares the parent's controller and uses it as its DataContext, so
' both controls bind to the same state. The user picks an employee through a search window, enters
' a password and confirms. Validation runs in the controller. When the controller raises
' Concluiu_Liberacao_Limite_Desconto, this control stores the new limits, shows them in a dialog
' and hides itself. The search window enlarges the parent with animations while open, and shrinks
' it back when the search ends.
Imports S9_Classes
Imports S9_Classe_Dados
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Excecao
Imports S9_Funcoes
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados.Util
Imports S9_Classe_Dados.Util.Validar
Imports Log = S9_Classe_Dados.Util.Log.Log
Imports S9_Ambiente

Public Class UC_Movimento_Descontos_Acrescimos_Adm

    ''' <summary>
    ''' A new search window is built on every magnifier click. WithEvents lets Terminou_Pesquisa be
    ''' handled below.
    ''' </summary>
    Private WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

    'V6.8: Tornado esses Dois Campos Public para ter eles na classe.
    Dim _Texto_Tipo_Tela As String

    ''' <summary>
    ''' Written only when a release completes, to "liberação de " followed by the lowercased screen
    ''' type text.
    ''' </summary>
    Private _Desconto_Acrescimo_Prod_Limitado_Por As String
    Public ReadOnly Property Desconto_Acrescimo_Prod_Limitado_Por As String
        Get
            Return _Desconto_Acrescimo_Prod_Limitado_Por
        End Get
    End Property

    ''' <summary>
    ''' Set at the same moment and to the same text as the product value above.
    ''' </summary>
    Private _Desconto_Acrescimo_Serv_Limitado_Por As String
    Public ReadOnly Property Desconto_Acrescimo_Serv_Limitado_Por As String
        Get
            Return _Desconto_Acrescimo_Serv_Limitado_Por
        End Get
    End Property

    ''' <summary>
    ''' The parent's controller, taken in the constructor, not created here. WithEvents lets this
    ''' control react to Concluiu_Liberacao_Limite_Desconto.
    ''' </summary>
    Private WithEvents _Controlador_Desconto_Acrescimo As Classe_Liberar_Limite_Desconto_Acrescimo_Movimento
    Public ReadOnly Property Controlador_Desconto_Acrescimo As Classe_Liberar_Limite_Desconto_Acrescimo_Movimento
        Get
            Return _Controlador_Desconto_Acrescimo
        End Get
    End Property

    'Pai desta Usercontrol
    Private _Tela_Pai As UC_Movimento_Descontos_Acrescimos

    Public ReadOnly Property Tela_Pai() As UC_Movimento_Descontos_Acrescimos
        Get
            Return _Tela_Pai
        End Get
    End Property

    ''' <summary>
    ''' The parent must already hold its controller, since it is read here. Texto_Tipo_Tela is used
    ''' lowercased in the limit texts and as given in the success dialog.
    ''' </summary>
    Public Sub New(ByVal Tela_Pai As UC_Movimento_Descontos_Acrescimos,
                   ByVal Texto_Tipo_Tela As String, ByVal Desconto_Acrescimo_Prod_Limitado_Por As String, ByVal Desconto_Acrescimo_Serv_Limitado_Por As String)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()
        _Texto_Tipo_Tela = Texto_Tipo_Tela
        ' Adicione qualquer inicialização após a chamada a InitializeComponent().

        _Tela_Pai = Tela_Pai
        _Controlador_Desconto_Acrescimo = Tela_Pai.Controlador_Desconto_Acrescimo
        Me.DataContext = Controlador_Desconto_Acrescimo

    End Sub

#Region "Pesquisa de Funcionários"

    ''' <summary>
    ''' The shrink animations run before the Cancelado check, so the parent returns toward its
    ''' compact size whether or not an employee was chosen. Each animation finally sets the parent's
    ''' size to its own MinHeight or MinWidth.
    ''' </summary>
    Private Sub _Pesquisa_Funcionario_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Funcionarios.Terminou_Pesquisa


        Dim _Fator_Progresso_Fade As Decimal = 100

        Modulo_Animacoes.Animar_Altura(Tela_Pai, Tela_Pai.ActualHeight, Tela_Pai.Tela_Raiz_Descontos.MinHeight,
                                Nothing, _Fator_Progresso_Fade, 0,
                                Sub() Tela_Pai.Height = Tela_Pai.MinHeight, True)

        Modulo_Animacoes.Animar_Largura(Tela_Pai, Tela_Pai.ActualWidth, Tela_Pai.Tela_Raiz_Descontos.MinWidth,
                                Nothing, _Fator_Progresso_Fade, 0,
                                Sub() Tela_Pai.Width = Tela_Pai.MinWidth, True)

        If Cancelado Then Exit Sub

        ' Desabilita_Buscas is raised while the three values are written and lowered afterwards.
        ' The detail keeps Ordem as the value to save, Codigo as the key and Apelido as the
        ' displayed text.
        Controlador_Desconto_Acrescimo.Detalhe_Funcionario.Desabilita_Buscas = True
        Controlador_Desconto_Acrescimo.Detalhe_Funcionario.Valor_Salvar = Entidade_Selecionada.Ordem

        Controlador_Desconto_Acrescimo.Detalhe_Funcionario.Valor_Chave = Entidade_Selecionada.Codigo

        Controlador_Desconto_Acrescimo.Detalhe_Funcionario.Valor_Detalhe = Entidade_Selecionada.Apelido
        Controlador_Desconto_Acrescimo.Detalhe_Funcionario.Desabilita_Buscas = False


    End Sub

#End Region

#Region "Eventos do ValidableControl"

    ''' <summary>
    ''' On success the handler writes the log and leaves. Every failure falls through to the warning
    ''' dialog, which gets the message and the control tied to the failing field.
    ''' </summary>
    Private Sub B_Confirmar_Liberacao_Click() Handles B_Confirmar_Liberacao.Click

        Dim Mensagem As String = ""
        ' The default when an exception names no known field, or is not a validation exception.
        Dim Controle As Control = B_Confirmar_Liberacao

        Try
            ' PasswordBox.Password is not a bindable dependency property, so it must be copied by
            ' hand before validation.
            Controlador_Desconto_Acrescimo.Senha_Funcionario = Senha_Funcionario.Password
            Controlador_Desconto_Acrescimo.Validar_Liberacao_Desconto()

            'LOG

            Dim Texto_Log As String = "Funcionário {0} liberou desconto máximo de {1} para produtos e {2} para serviços."
            ' For example, an employee "Ana" releasing 10 and 5 gives "Funcionário Ana liberou
            ' desconto máximo de 10 para produtos e 5 para serviços."
            Texto_Log = String.Format(Texto_Log, Controlador_Desconto_Acrescimo.Detalhe_Funcionario.Valor_Detalhe,
                                      Controlador_Desconto_Acrescimo.Novo_Valor_Desconto_Liberado_Prod, Controlador_Desconto_Acrescimo.Novo_Valor_Desconto_Liberado_Serv)
            Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Financeiro, S9_Classe_Dados.Util.Log.[Enum].Telas.Liberar_Limite_Desconto_Compra,
                         S9_Classe_Dados.Util.Log.[Enum].Acao_BASICO.Alterar, Texto_Log)

            ' Leaving here skips the warning dialog, so only the error paths reach it.
            Exit Sub

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            Mensagem = ex.Message

            ' Field names are matched as exact strings. A name not listed leaves the confirm
            ' button as the control, and only the employee search box gets an error text.
            Select Case ex.Nome_Campo
                Case "Funcionário"
                    Controle = Funcionario_Busca
                    Funcionario_Busca.Mensagem_Erro = ex.Message
                Case "Senha"
                    Controle = Senha_Funcionario

            End Select

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            Mensagem = ex.Message

            ' Only the two discount fields get an error text. A password error just changes the
            ' target control.
            Select Case ex.Nome_Campo
                Case "Desconto Produto"
                    Controle = Desconto_Prod
                    Desconto_Prod.Mensagem_Erro = ex.Message
                Case "Desconto Serviço"
                    Controle = Desconto_Serv
                    Desconto_Serv.Mensagem_Erro = ex.Message
                Case "Senha"
                    Controle = Senha_Funcionario
            End Select

        Catch ex As Exception
            ' Any other exception shows its raw message, with the confirm button as the control.
            Mensagem = ex.Message

        End Try

        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)

    End Sub

    ''' <summary>
    ''' The controller is cancelled first. The typed password is then cleared so it does not remain
    ''' for the next opening. The control hides over 300 and focus moves from the parent to the next
    ''' element.
    ''' </summary>
    Private Sub B_Cancelar_Liberacao_Click() Handles B_Cancelar_Liberacao.Click

        Controlador_Desconto_Acrescimo.Cancelar_Liberacao_Desconto()

        'Deixar o password vazio
        Senha_Funcionario.Password = String.Empty

        Call Ocultar_Tela(Me, 300, 0, True, Sub() Tela_Pai.MoveFocus(New System.Windows.Input.TraversalRequest(FocusNavigationDirection.Next)), False, Nothing)

    End Sub

#End Region

    ''' <summary>
    ''' Both limits are stored and the general limit becomes the smaller one. For example, product
    ''' 10 and service 15 give a general limit of 10. Closing the dialog hides this control and
    ''' moves focus on, as on cancel.
    ''' </summary>
    Private Sub _Liberar_Limite_Desconto_Concluiu_Liberacao_Limite_Desconto(Novo_Desconto_Produto As Decimal, Novo_Desconto_Servico As Decimal) Handles _Controlador_Desconto_Acrescimo.Concluiu_Liberacao_Limite_Desconto

        _Desconto_Acrescimo_Prod_Limitado_Por = "liberação de " & _Texto_Tipo_Tela.ToLower
        _Desconto_Acrescimo_Serv_Limitado_Por = "liberação de " & _Texto_Tipo_Tela.ToLower

        Controlador_Desconto_Acrescimo.Valor_Desconto_Liberado_Prod = Novo_Desconto_Produto
        Controlador_Desconto_Acrescimo.Valor_Desconto_Liberado_Serv = Novo_Desconto_Servico

        Controlador_Desconto_Acrescimo.Valor_Desconto_Liberado_Geral = Math.Min(Novo_Desconto_Produto, Novo_Desconto_Servico)

        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
                       _Texto_Tipo_Tela & " de Produtos liberado para " & Controlador_Desconto_Acrescimo.Valor_Desconto_Liberado_Prod & "% e o " & _Texto_Tipo_Tela & " de Serviços liberado para " & Controlador_Desconto_Acrescimo.Valor_Desconto_Liberado_Serv & "%.",
                       Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing,
                       Sub() Call Ocultar_Tela(Me, 300, 0, True, Sub() Tela_Pai.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next)), False, Nothing),
                       "", TextAlignment.Center, False, True, False)

    End Sub

    ''' <summary>
    ''' The three template names are passed to the search window. The one named
    ''' "Busca_Completa_Funcionarios" also turns photo search on, through the handler below.
    ''' </summary>
    Private Sub Funcionario_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Funcionario_Busca.Clicou_Lupa

        _Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca",
                           {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                           "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_Funcionarios_Busca_Filtro,
                            Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                            Ambiente.Versao_Shop.Todas, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)

        ' The filter is reset before its values are set, so earlier state does not carry over.
        ' Only active employees are listed, three per page.
        With _Pesquisa_Funcionarios.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Ativo = True
            .Registros_Pagina = 3
        End With

        ' These minimums are the target size the parent is animated to while the search is open.
        _Pesquisa_Funcionarios.MinHeight = 532
        _Pesquisa_Funcionarios.MinWidth = 908

        ' Photos are searched only for the complete template, compared with its registered name.
        AddHandler _Pesquisa_Funcionarios.Alterou_Template, Sub(send, nome_template) _
                                                                _Pesquisa_Funcionarios.Controlador.Pesquisar_Fotos = (nome_template = "Busca_Completa_Funcionarios")

        ' The same factor drives both size animations and the fade-in of the search window.
        Dim _Fator_Progresso_Fade = 100

        Modulo_Animacoes.Animar_Altura(Tela_Pai, Tela_Pai.ActualHeight, _Pesquisa_Funcionarios.MinHeight,
                                Nothing, _Fator_Progresso_Fade, 0,
                                Sub() Tela_Pai.Height = _Pesquisa_Funcionarios.MinHeight, False)

        Modulo_Animacoes.Animar_Largura(Tela_Pai, Tela_Pai.ActualWidth, _Pesquisa_Funcionarios.MinWidth,
                                 Nothing, _Fator_Progresso_Fade, 0,
                                 Sub()
                                     ' Opacity starts at 0 so the search window opened inside
                                     ' Tela_Raiz_Descontos can fade in once the width animation
                                     ' ends. The typed employee text is passed on as the initial
                                     ' search.
                                     _Pesquisa_Funcionarios.Opacity = 0
                                     _Pesquisa_Funcionarios.Abrir_Selecao(Tela_Pai.Tela_Raiz_Descontos, Tela_Em_Si, Senha_Funcionario, Funcionario_Busca.Text,
                                                                          New Thickness, Funcionario_Busca, False, True, True, True, True)
                                     Extensoes_Opacidade.Exibir(_Pesquisa_Funcionarios, _Fator_Progresso_Fade, 0, Nothing, True)
                                     Tela_Pai.Width = _Pesquisa_Funcionarios.MinWidth
                                 End Sub, False)

    End Sub

    ''' <summary>
    ''' With Alt held, WPF reports Key.System and puts the real key in SystemKey. Keys not listed
    ''' are marked unhandled again so they keep routing.
    ''' </summary>
    Private Sub UC_Movimento_Descontos_Acrescimos_Adm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        e.Handled = True

        Select Case If(e.Key = Key.System, e.SystemKey, e.Key)

            Case Key.F2
                ' Focusing the button first makes the field being edited lose focus before
                ' validation reads the controller.
                B_Confirmar_Liberacao.Focus()
                B_Confirmar_Liberacao_Click()

            Case Key.Escape
                B_Cancelar_Liberacao_Click()

            Case Else
                e.Handled = False

        End Select

    End Sub

    Private Sub UC_Movimento_Descontos_Acrescimos_Adm_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' In an instance method a Static local persists per instance. So only the first Loaded,
        ' not later reloads when the control re-enters the tree, puts focus on the employee
        ' search.
        Static _Ja_Carregou_Primeira_Vez As Boolean

        If _Ja_Carregou_Primeira_Vez Then Exit Sub

        _Ja_Carregou_Primeira_Vez = True

        Funcionario_Busca.Focus()

    End Sub

End Class
