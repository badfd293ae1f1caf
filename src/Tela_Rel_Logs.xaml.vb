' Code-behind for a docked screen that gathers filters for a log report and hands the work to a
' Classe_Logs_Relatorio controller, which is also the screen's DataContext. Lookup buttons open
' branch and employee searches. The employee search grows the screen with animations, then shrinks
' it back and writes the chosen employee into Detalhe_Funcionario. Printing, by button or Ctrl+P,
' calls Pesquisar_Log and maps validation errors to the offending control. The controller's
' Pesquisa_Concluida event then either shows an error or opens the report behind a waiting circle.
' Most inputs exist twice, plain and _V2, and Impressao_Relatorio decides which copy receives
' errors, search text and popups.
Imports S9_Classe_Dados.S9DbContext
Imports S9_Ambiente
Imports System.Data.Linq.SqlClient
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Sync_Classes
Imports S9_Excecao.Excecoes
Imports S9_Recursos
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes

Partial Public Class Tela_Rel_Logs
    Inherits JaltaRioTela_Acoplavel

#Region "Enumerador"

    ''' <summary>
    ''' Fixed identifier for this screen; the F1 handler passes it to the help lookup.
    ''' </summary>
    Public ReadOnly Property Tela_Enum() As Enumerador.Tela_Origem_Logs
        Get
            Return Enumerador.Tela_Origem_Logs.Relatorio_Log
        End Get
    End Property

#End Region

#Region "Propriedades"

#Region "Controlador"
    'Cria uma nova nova class, que ira receber o objeto criado
    Public WithEvents Controlador As Classe_Logs_Relatorio = New Classe_Logs_Relatorio()
#End Region

#Region "Controladores - Tabela Estrangeira"

    ''' <summary>
    ''' Declared WithEvents, so each new instance assigned on a lookup click is automatically wired
    ''' to the Terminou_Pesquisa handler below, and the previous instance is unhooked.
    ''' </summary>
    Dim WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

#End Region

    ''' <summary>
    ''' Every animation and fade in this file receives CInt(Tempo), so changing this one value
    ''' changes the length of all of them together.
    ''' </summary>
    Private Tempo As Decimal = 100

#End Region

#Region "Construtor"

    ''' <summary>
    ''' DataContext is set before Adicionar_Estacoes, so the station combo bindings resolve against
    ''' the same controller that receives the stations.
    ''' </summary>
    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

        Me.DataContext = Me.Controlador

        'Adiciona as estaçoes a comboBox
        Me.Controlador.Adicionar_Estacoes()


    End Sub

#End Region

#Region "Eventos"

#Region "Pesquisa Filiais"

    ''' <summary>
    ''' Opens the branch search seeded with whatever is already typed in the Original layout's box.
    ''' </summary>
    Private Sub Text_Filiais_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filiais.Clicou_Lupa

        'Pesquisa por um numero qualquer.
        Me.Controlador.Detalhe_Filial.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Filiais - Busca", Me.Text_Filiais, Nothing, Me.Text_Filiais.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Me.Text_Filiais, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Configuracoes, Nothing, 0, True, True, True, "")

    End Sub
    ''' <summary>
    ''' Same call as the handler above, but bound to the V2 layout's box.
    ''' </summary>
    Private Sub Text_Filiais_V2_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filiais_V2.Clicou_Lupa

        Me.Controlador.Detalhe_Filial.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Filiais - Busca", Me.Text_Filiais_V2, Nothing, Me.Text_Filiais_V2.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Me.Text_Filiais_V2, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Configuracoes, Nothing, 0, True, True, True, "")

    End Sub

#End Region

#Region "Pesquisar - Funcionarios"


    ''' <summary>
    ''' Serves both layouts. A fresh search screen is built on every click rather than reused.
    ''' </summary>
    Private Sub TextBox_Pesquisa_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Funcionarios.Clicou_Lupa, Text_Funcionarios_V2.Clicou_Lupa

        Me._Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "Estilo_Expander_Busca_Configuracoes", "Estilo_Borda_Externa_Configuracoes", "Nome", New Tela_Funcionarios_Busca_Filtro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Corporate, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)

        ' Photos are fetched only while the complete template is shown. The lambda reads the field
        ' each time, so it always targets the current search instance.
        AddHandler Me._Pesquisa_Funcionarios.Alterou_Template, Sub(send As Object, Nome_Template As String) Me._Pesquisa_Funcionarios.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")

        ' Limits the search to three records per page.
        Me._Pesquisa_Funcionarios.Controlador.Controlador_Filtro.Registros_Pagina = 3

        ' These minimums are also the targets the screen animates its own height and width to, so
        ' the search fits inside it.
        Me._Pesquisa_Funcionarios.MinHeight = 532
        Me._Pesquisa_Funcionarios.MinWidth = 908

        'Dimmensiona a altura da tela conforme apaarece
        S9_Funcoes.Modulo_Animacoes.Animar_Altura(Me, Me.ActualHeight, Me._Pesquisa_Funcionarios.MinHeight, Nothing, CInt(Tempo), 0, Sub() Me.Height = Me._Pesquisa_Funcionarios.MinHeight, False)

        'Largura
        S9_Funcoes.Modulo_Animacoes.Animar_Largura(Me, Me.ActualWidth, Me._Pesquisa_Funcionarios.MinWidth, Nothing, CInt(Tempo), 0,
                                                   Sub()
                                                       ' Starts the search invisible so that the Exibir
                                                       ' call below can fade it in from zero once the width
                                                       ' animation has finished.
                                                       Me._Pesquisa_Funcionarios.Opacity = 0
                                                       ' The V2 layout supplies the V2 box's text and
                                                       ' control. Any other Impressao_Relatorio value uses
                                                       ' the Original box.
                                                       Me._Pesquisa_Funcionarios.Abrir_Selecao(Me.Tela_Raiz, Me.Tela_Em_Si, Me.cbo_Texto_Descricao, If(Me.Controlador.Impressao_Relatorio = Impressao_Relatorio.V2, Me.Text_Funcionarios_V2.Text, Me.Text_Funcionarios.Text), New Thickness(10, 10, 10, 10), If(Me.Controlador.Impressao_Relatorio = Impressao_Relatorio.V2, Me.Text_Funcionarios_V2, Me.Text_Funcionarios), False, True, True, True, True)
                                                       Extensoes_Opacidade.Exibir(Me._Pesquisa_Funcionarios, CInt(Tempo), 0, Nothing, True)
                                                       Me.Width = Me._Pesquisa_Funcionarios.MinWidth
                                                   End Sub, False)

    End Sub

    ''' <summary>
    ''' The screen is animated back to its base MinHeight and MinWidth whether or not the search was
    ''' cancelled.
    ''' </summary>
    Private Sub _Pesquisa_Funcionarios_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As S9_Classe_Dados.Funcionarios) Handles _Pesquisa_Funcionarios.Terminou_Pesquisa

        'Dimmensiona a altura da tela conforme apaarece
        S9_Funcoes.Modulo_Animacoes.Animar_Altura(Me, Me.ActualHeight, MyBase.MinHeight, Nothing, CInt(Tempo), 0, Sub() Me.Height = MyBase.MinHeight, True)

        'Largura
        S9_Funcoes.Modulo_Animacoes.Animar_Largura(Me, Me.ActualWidth, MyBase.MinWidth, Nothing, CInt(Tempo), 0, Sub() Me.Width = MyBase.MinWidth, True)

        If Not Cancelado Then

            ' A finished search with no selection only shrinks the screen and leaves the current
            ' employee unchanged.
            If Entidade_Selecionada Is Nothing Then Exit Sub

            'Quando pressionou buscar
            Me.Controlador.Detalhe_Funcionario.Desabilita_Buscas = True

            ' Ordem goes to Valor_Salvar, Codigo to Valor_Chave and Apelido to Valor_Detalhe. All
            ' three are written while Desabilita_Buscas is True.
            Me.Controlador.Detalhe_Funcionario.Valor_Salvar = Entidade_Selecionada.Ordem
            Me.Controlador.Detalhe_Funcionario.Valor_Chave = Entidade_Selecionada.Codigo
            Me.Controlador.Detalhe_Funcionario.Valor_Detalhe = Entidade_Selecionada.Apelido

            Me.Controlador.Detalhe_Funcionario.Desabilita_Buscas = False

        End If

    End Sub

#End Region

#Region "Forms Linsteners"

    ''' <summary>
    ''' Atalhos do teclado
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Tela_Rel_Logs_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front and reset only in Case Else. The keys listed below stay handled
        ' even when their branch does nothing; P without Ctrl is released.
        e.Handled = True

        ' The test masks only the Control bit, so Ctrl+Shift+P also counts. For example, Control
        ' Or Shift, And Control, gives Control, which is True.
        Dim ctrl As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

        Select Case e.Key

            'Executa a função de imprimir se o botão estiver habilitado
            Case Key.P

                ' Ctrl+P prints only when the print button is enabled. When it is disabled, the
                ' key is still consumed.
                If ctrl Then
                    If Me.btnImprimir.IsEnabled Then btnImprimir_Click()
                Else
                    e.Handled = False
                End If

            ' F1 opens help for this screen's Tela_Enum.
            Case Key.F1
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)

            ' Escape closes the screen through its control bar.
            Case Key.Escape
                Me.Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False

        End Select

    End Sub

    ''' <summary>
    ''' Loaded can fire again each time the screen enters a visual tree. The resize lock below is
    ''' reapplied on every call, while the remaining setup runs only once.
    ''' </summary>
    Private Sub Tela_Rel_Logs_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Dim Janela = Me.Janela_Responsavel
        ' Resizing is locked only when the host is a JaltaRioJanela_Host; other hosts keep their
        ' own ResizeMode.
        If TypeOf (Janela) Is JaltaRioJanela_Host Then Janela.ResizeMode = System.Windows.ResizeMode.NoResize

        ' A Static local in an instance method keeps its value per instance, so the second Loaded
        ' for the same screen exits here.
        Static Tela_Carregada As Boolean = False
        If Tela_Carregada Then Exit Sub
        Tela_Carregada = True

        ' Starts the layout combo on the RetroTouch_1 layout name.
        Me.cbo_Layout.Text = Ex_Enumeradores.Ler_Nome(Enumerador.Relatorios.Tipo_Relatorio_Layout_Log.RetroTouch_1)



        Me.Text_Filiais.Focus()

    End Sub

    ''' <summary>
    ''' When the screen is not docked, double-clicks on the control bar are swallowed before its own
    ''' handlers see them.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick

        'Se não estiver acoplada
        If Not Me.Acoplado Then
            e.Handled = True
        Else
            e.Handled = False
        End If

    End Sub

#Region "Relatorio"

    ''' <summary>
    ''' Takes no parameters, so the KeyDown handler can call it directly as well as through the
    ''' button's Click event.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        'Pesquisa itens

        Dim componente_errado As Object = Nothing
        Dim Texto As String = ""
        Try

            ' Validation is done inside Pesquisar_Log. Results do not come back here but arrive
            ' later through Controlador_Pesquisa_Concluida.
            Me.Controlador.Pesquisar_Log()

        Catch ex As Validacao.Campo_Obrigatorio_Branco

            ' Only the names listed below are matched. Any other field name leaves
            ' componente_errado as Nothing, so the dialog opens with no control attached.
            Select Case ex.Nome_Campo

                Case "Filial"
                    ' A value of Original marks the plain control. Every other Impressao_Relatorio
                    ' value marks the V2 control.
                    If Me.Controlador.Impressao_Relatorio = Impressao_Relatorio.Original Then
                        componente_errado = Me.Text_Filiais
                        Me.Text_Filiais.Mensagem_Erro = ex.Message
                    Else
                        componente_errado = Me.Text_Filiais_V2
                        Me.Text_Filiais_V2.Mensagem_Erro = ex.Message
                    End If
                Case "Data Inicial"
                    If Me.Controlador.Impressao_Relatorio = Impressao_Relatorio.Original Then
                        componente_errado = Me.Data_De
                        Me.Data_De.Mensagem_Erro = ex.Message
                    Else
                        componente_errado = Me.Data_De_V2
                        Me.Data_De_V2.Mensagem_Erro = ex.Message
                    End If

                Case "Data Final"
                    If Me.Controlador.Impressao_Relatorio = Impressao_Relatorio.Original Then
                        componente_errado = Me.Data_Ate
                        Me.Data_Ate.Mensagem_Erro = ex.Message
                    Else
                        componente_errado = Me.Data_Ate_V2
                        Me.Data_Ate_V2.Mensagem_Erro = ex.Message
                    End If

            End Select

            ' The flagged control is passed to the dialog together with the message that was
            ' already written into it.
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal, Nothing, componente_errado, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        Catch ex As Validacao.Campo_Corporate

            ' Field-level errors of this second kind are routed the same way, covering module,
            ' station name and level.
            Select Case ex.Nome_Campo

                Case "Módulo"
                    If Me.Controlador.Impressao_Relatorio = Impressao_Relatorio.Original Then
                        componente_errado = Me.cboModulo
                        Me.cboModulo.Mensagem_Erro = ex.Message
                    Else
                        componente_errado = Me.cboModulo_V2
                        Me.cboModulo_V2.Mensagem_Erro = ex.Message
                    End If


                Case "Nome da Estação"
                    If Me.Controlador.Impressao_Relatorio = Impressao_Relatorio.Original Then
                        componente_errado = Me.cbo_Nome_Estacao
                        Me.cbo_Nome_Estacao.Mensagem_Erro = ex.Message
                    Else
                        componente_errado = Me.cbo_Nome_Estacao_V2
                        Me.cbo_Nome_Estacao_V2.Mensagem_Erro = ex.Message
                    End If

                Case "Nível"
                    If Me.Controlador.Impressao_Relatorio = Impressao_Relatorio.Original Then
                        componente_errado = Me.cbo_Nivel
                        Me.cbo_Nivel.Mensagem_Erro = ex.Message
                    Else
                        componente_errado = Me.cbo_Nivel_V2
                        Me.cbo_Nivel_V2.Mensagem_Erro = ex.Message
                    End If

            End Select
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal, Nothing, componente_errado, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub

        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End Try

    End Sub

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

        ' Marks the completion event as handled by this screen.
        e.Handled = True

        ' A search error is shown in a dialog whose close callback moves focus to the next
        ' element.
        If e.Exception IsNot Nothing Then

            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal, Nothing, Nothing, Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.[Next])), "", TextAlignment.Center, False, True, False)

        Else

            ' The waiting circle is displayed over the screen and marks itself active once its
            ' show animation starts it.
            Dim circulo = New S9_Funcoes.Espera_Circular()

            'Animação de exibição
            S9_Funcoes.Modulo_Animacoes.Exibir_Tela(circulo, Me.Tela_Raiz, Me.Tela_Em_Si, False, 300, 0, True, Sub() circulo.Ativo = True, Nothing, True, Nothing)

            ' The report opens over the screen; the circle goes when it is up (or when opening fails).
            Try
                ' Set before opening, so the report knows to return focus to the print button.
                S9_Classes.Relatorio.Retorno_Foco = Me.btnImprimir
                Me.Controlador.Abrir_Relatorios()
            Finally
                ' Finally hides the circle whether Abrir_Relatorios returns or throws. An
                ' exception still propagates after the circle is hidden.
                S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(circulo)
            End Try

        End If

    End Sub

#End Region

#Region "Botoes Filiais"

    ''' <summary>
    ''' Holds a single help popup shared by both layouts' help buttons.
    ''' </summary>
    Dim Ajuda_Filial As UC_Ajuda_Rel_Contas_Filial

    Private Sub B_Ajuda_Filial_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Filial.Click, B_Ajuda_Filial_V2.Click

        ' A new popup is created only when none exists or the last one is closed, so clicking
        ' again while it is open does nothing.
        If Ajuda_Filial Is Nothing OrElse Ajuda_Filial.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then

            Ajuda_Filial = New UC_Ajuda_Rel_Contas_Filial()

            ' The popup is anchored to whichever button raised the click.
            Ajuda_Filial.Mostrar(Me, If(sender Is Me.B_Ajuda_Filial_V2, Me.B_Ajuda_Filial_V2, Me.B_Ajuda_Filial), Nothing)

        End If

    End Sub

#End Region

#End Region

#End Region

End Class
