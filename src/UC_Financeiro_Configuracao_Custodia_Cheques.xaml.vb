Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Log.[Enum]
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_DirtyChecker
Imports S9_Funcoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Modulo_Formularios
Imports S9_Funcoes.Modulo_Mascara_Dados
Imports S9_Utilitarios_Dados
Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media.Animation

''' <summary>
''' Settings screen editing the controller it receives. Save is enabled only while the fields differ
''' from the last save or load.
''' </summary>
Public Class UC_Financeiro_Configuracao_Custodia_Cheques

    Private _Controlador_Configuracao As Classe_Financeiro_Contas_Configuracoes_v2
    Public ReadOnly Property Controlador_Configuracao As Classe_Financeiro_Contas_Configuracoes_v2
        Get
            Return _Controlador_Configuracao
        End Get
    End Property

    Sub New(Controlador As Classe_Financeiro_Contas_Configuracoes_v2)

        ' Esta chamada é exigida pelo designer
        InitializeComponent()

        ' O DirtyChecker para modificação de algum dado para apresentação do botão Voltar/Cancelar
        _DChecker = New DirtyChecker
        ' Watching Grid_Raiz covers every input on the screen, so a change in any field enables
        ' Save.
        _DChecker.Container = Grid_Raiz

        'ao carregar as configurações, o padrão é obrigatório para este módulo
        Controlador.Plano_Contas_Receita_Despesa_Padrao = Plano_Contas3_Fixos.Receita_Prestacao_Servicos

        ' Define o controlador que será apresentado
        ' e o dataContext da tela, para melhor apresentação dos dados
        _Controlador_Configuracao = Controlador
        DataContext = _Controlador_Configuracao

    End Sub

#Region "Ajudas"

    Private Sub B_Ajuda_Valor_Restante_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Valor_Restante.MouseUp
        Static Tela_Ajuda_Valor_Restante As Ajuda_Valor_Restante_C_C
        ' The popup is kept between clicks. A new one is made only when none exists or the last
        ' one is in the Apresentando_Sumindo state, so repeated clicks do not stack popups.
        If Tela_Ajuda_Valor_Restante Is Nothing OrElse Tela_Ajuda_Valor_Restante.Situacao = JaltaRioPopup_Situacao.Apresentando_Sumindo Then
            Tela_Ajuda_Valor_Restante = New Ajuda_Valor_Restante_C_C
            Tela_Ajuda_Valor_Restante.Mostrar(Me, B_Ajuda_Valor_Restante)
        End If
    End Sub

    Private Sub B_Ajuda_Plano_Padrao_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Plano_Padrao.MouseUp

        Static Tela_Ajuda_Plano_Padrao As Ajuda_Custodia_Plano_Contas

        If Tela_Ajuda_Plano_Padrao Is Nothing OrElse Tela_Ajuda_Plano_Padrao.Situacao = JaltaRioPopup_Situacao.Apresentando_Sumindo Then
            Tela_Ajuda_Plano_Padrao = New Ajuda_Custodia_Plano_Contas
            Tela_Ajuda_Plano_Padrao.Mostrar(Me, B_Ajuda_Plano_Padrao)
        End If

    End Sub

#End Region

#Region "Botões Padrões"

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' If the user declines to discard edits, nothing is cancelled, logged or hidden.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then Exit Sub

        _Controlador_Configuracao.Cancela_Alteracoes()

        ' Log
        Log.Escrever(Modulo.Financeiro, Telas.NI__Desconhecido, Acao_BASICO.Voltou)

        Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)

    End Sub

    Private Sub UC_Financeiro_Configuracao_Custodia_Cheques_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Static here keeps one flag per screen instance, so a repeated Loaded (re-adding to the
        ' tree) does not reload the settings.
        Static Carregado As Boolean

        If Carregado Then Exit Sub
        Carregado = True

        ' Start runs before the previous settings are loaded.
        _DChecker.Start()
        Controlador_Configuracao.Carregar_Configuracoes_Anteriores()

    End Sub

    ' Chama o método de identificação de dados alterados para a apresentação do botão Voltar/Cancelar
    Private WithEvents _DChecker As DirtyChecker
    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

#End Region

#Region "Grade"

    ''' <summary>
    ''' Everything is saved here in one call. Restarting the checker afterwards disables Save until
    ''' the next edit.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        ' *** Faz as gravações necessárias, onde cada campo será gravado conforme mudança no modo de Edição

        ' A tela só valida pois são configurações, sendo selecionadas no elemento correto. Ao Gravar, irá gravar tudo
        Controlador_Configuracao.Salvar_Configuracoes()

        ' Log
        Log.Escrever(Modulo.Financeiro, Telas.NI__Desconhecido, Acao_INTERMEDIARIO.Criou_Editou, "Alterou as configurações")

        ' Zera o DirtyChecker para gravar apenas novamente caso alguma alteração
        _DChecker.Start()

    End Sub

#End Region

#Region "Teclas"

    Private Sub Tela_Configuracoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' All keys are taken first; only keys not listed are handed back to other handlers.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                ' F2 does nothing while Save is disabled.
                If B_Gravar.IsEnabled Then B_Gravar.Focus() : B_Gravar.Gravar()
            Case Key.Escape
                ' Escape goes through the same discard confirmation as the Voltar button.
                B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select

    End Sub

#End Region

#Region "Busca"

    Private Sub Busca_Credito_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Credito.Clicou_Lupa

        ' Tabela para seleção do Plano de Contas - Busca
        Controlador_Configuracao.Detalhe_Plano_Contas3_Debito.Selecionar(Grid_Raiz, Tela_Em_Si, "Planos de Contas Nível 3 - Busca", Busca_Credito, , Busca_Credito.Text, , , , , , , , Busca_Credito)

    End Sub

#End Region

End Class
