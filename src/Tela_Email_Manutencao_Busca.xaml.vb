' Search panel of the email maintenance screen: it edits the filter held by the parent screen's
' controller and asks that controller to run the query. The magnifier on the employee field opens
' a simple-search dialog over employees, and its Terminou_Pesquisa event copies the chosen record
' into the filter's employee detail. Clearing resets that detail, the email configuration order
' and the combo. Keyboard shortcuts call the same button handlers, but only while those buttons
' are enabled.
Imports System.ComponentModel
Imports System.Data.Entity

Imports S9_Classes

Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Ambiente

Imports S9_Classe_Dados

Imports S9_Utilitarios_Dados
Imports System.Windows.Input


Public Class Tela_Email_Manutencao_Busca


    ''' <summary>
    ''' Passed to Arquivos_Ajuda.Abrir_Ajuda when F1 is pressed.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Tela_Origem_Logs = Tela_Origem_Logs.Email_Manutencao_de_Email_Busca

    Dim _Tela_Pai As EmailMaintenanceScreen

    ''' <summary>
    ''' Declared WithEvents so Terminou_Pesquisa is wired through Handles; each magnifier click
    ''' replaces it with a new dialog.
    ''' </summary>
    Private WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

    Public Sub New(ByVal Tela_Pai As EmailMaintenanceScreen)

        ' Essa chamada é exigida pelo designer.
        InitializeComponent()

        Me._Tela_Pai = Tela_Pai

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub

    Private Sub B_Voltar_Email_Click() Handles B_Voltar_Email.Click
        ' Depending on its caption, the same button either closes the whole parent screen or only
        ' removes this search panel.
        If B_Voltar_Email.Content = "Sair" Then
            _Tela_Pai.Botoes_Controle_Tela.Fechar()
        Else
            _Tela_Pai.Remove_Tela_Busca_Manutencao_Emails()
        End If
    End Sub

    Private Sub B_Buscar_Email_Click() Handles B_Buscar_Email.Click
        ' The wait indicator is inserted before the search is started.
        Me._Tela_Pai.Insere_Espera_Circular_Pesquisa()
        Me._Tela_Pai.Controlador.Pesquisar(False)
    End Sub

    Private Sub Funcionario_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Funcionario_Busca.Clicou_Lupa
        Dim Controlador As New Classe_Funcionarios(False, False)

        ' The dialog pages employee results three records at a time.
        Controlador.Controlador_Filtro.Registros_Pagina = 3

        Me._Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "Estilo_Expander_Busca_Configuracoes", "Estilo_Borda_Externa_Configuracoes", "Nome", New Tela_Funcionarios_Busca_Filtro(), Controlador:=Controlador)
        ' Photos are fetched only while the complete template is selected; switching to either of
        ' the other two templates sets Pesquisar_Fotos to False.
        AddHandler Me._Pesquisa_Funcionarios.Alterou_Template, Sub(send, Nome_Template) Me._Pesquisa_Funcionarios.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")

        Me._Pesquisa_Funcionarios.Abrir_Selecao(Me._Tela_Pai.Tela_Raiz, Me.Tela_Em_Si_Buscas_Email, Combo_Configuracao, Funcionario_Busca.Text, Nothing, Funcionario_Busca)

    End Sub

    Private Sub _Pesquisa_Funcionarios_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Funcionarios.Terminou_Pesquisa
        ' A cancelled search or an empty selection leaves the filter untouched and keeps the
        ' dialog reference.
        If Not Cancelado Then
            If Entidade_Selecionada Is Nothing Then
                Exit Sub
            End If

            Me._Pesquisa_Funcionarios = Nothing

            ' Desabilita_Buscas stays True while the order, code and nickname are written, then
            ' goes back to False.
            _Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Funcionario.Desabilita_Buscas = True
            _Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Funcionario.Valor_Salvar = Entidade_Selecionada.Ordem
            _Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Funcionario.Valor_Chave = Entidade_Selecionada.Codigo
            _Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Funcionario.Valor_Detalhe = Entidade_Selecionada.Apelido
            _Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Funcionario.Desabilita_Buscas = False
        End If
    End Sub

    Private Sub B_Limpar_Email_Click() Handles B_Limpar_Email.Click
        Me._Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Funcionario.Inicializar()
        ' Together with combo index 0, this puts the configuration filter back to its first entry.
        Me._Tela_Pai.Controlador.Controlador_Filtro.Ordem_Configuracao_Email = 0

        Combo_Configuracao.SelectedIndex = 0

        Me.Funcionario_Busca.Focus()
    End Sub

    Private Sub Tela_Documentos_Manutencao_Busca_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front, and only the Case Else branch hands unmapped keys
        ' back to WPF.
        e.Handled = True

        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F11
                ' Because each shortcut checks IsEnabled first, a disabled button cannot be
                ' triggered from the keyboard.
                If Me.B_Buscar_Email.IsEnabled Then
                    B_Buscar_Email_Click()
                End If
            Case Key.F5
                If Me.B_Limpar_Email.IsEnabled Then
                    B_Limpar_Email_Click()
                End If
            Case Key.Escape
                If Me.B_Voltar_Email.IsEnabled Then
                    B_Voltar_Email_Click()
                End If
            Case Else
                e.Handled = False

        End Select
    End Sub

End Class
