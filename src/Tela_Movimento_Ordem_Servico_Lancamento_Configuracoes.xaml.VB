Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_DirtyChecker
Imports JaltaRio_Classe_Dados

Public Class Tela_Movimento_Ordem_Servico_Lancamento_Configuracoes

#Region " Declarações "

    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            Return Enumerador.Tela_Origem_Logs.Movimento_Ordem_Servico_Lancamento_Configuracoes
        End Get
    End Property

    Public Sub New()

        Me.InitializeComponent()

        CType(Aba_Geral.UserControl, UC_Movimento_Ordem_Servico_Lancamento_Configuracoes_Geral).Tela_Pai = Me
        CType(Aba_Agendamento.UserControl, UC_Movimento_Ordem_Servico_Lancamento_Configuracoes_Agendamento).Tela_Pai = Me

        Me._DChecker = New S9_DirtyChecker.DirtyChecker()
        Me._DChecker.Container = Me.Grid_Host

    End Sub

#End Region

#Region " Propriedades "

    Public ReadOnly Property UC_Geral As UC_Movimento_Ordem_Servico_Lancamento_Configuracoes_Geral
        Get
            Return CType(Aba_Geral.UserControl, UC_Movimento_Ordem_Servico_Lancamento_Configuracoes_Geral)
        End Get
    End Property
    Public ReadOnly Property UC_Agendamento As UC_Movimento_Ordem_Servico_Lancamento_Configuracoes_Agendamento
        Get
            Return CType(Aba_Agendamento.UserControl, UC_Movimento_Ordem_Servico_Lancamento_Configuracoes_Agendamento)
        End Get
    End Property

    Private WithEvents _DChecker As DirtyChecker

    Private WithEvents _Tela_Pai As Tela_Movimento_Ordem_Servico_Lancamento

    Public Property Tela_Pai As Tela_Movimento_Ordem_Servico_Lancamento
        Get
            Return Me._Tela_Pai
        End Get
        Set(ByVal Value As Tela_Movimento_Ordem_Servico_Lancamento)

            Me._Tela_Pai = Value

            If Not Me._Tela_Pai Is Nothing Then

                Me.Controlador = Me._Tela_Pai.Controlador.Controlador_Configuracao

            End If

        End Set
    End Property

    Private _Controlador As Classe_Saida_Tela_Ordem_Servico_Configuracoes_Lancamento

    Public Property Controlador() As Classe_Saida_Tela_Ordem_Servico_Configuracoes_Lancamento
        Get
            Return Me._Controlador
        End Get
        Set(ByVal Value As Classe_Saida_Tela_Ordem_Servico_Configuracoes_Lancamento)

            Me._Controlador = Value

        End Set
    End Property

#End Region

#Region " Metodos Diversos "

    Private Sub B_Gravar_Configuracao_Valida_Gravacao(ByVal sender As Object, ByVal e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar_Configuracao.Valida_Gravacao

        Me.Tela_Pai.Controlador.Controlador_Configuracao.Salvar_Configuracoes(False)
        Me.Grava_Log("Copiando uma OS", Funcoes_Util_Dados.Tipo_Log.Editar)
        Me._DChecker.Start()

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        If Not Me._DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar_Configuracao, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then
            Exit Sub
        End If

        Me.Tela_Pai.Controlador.Controlador_Configuracao.Cancela_Alteracoes()
        Me.Tela_Pai.Controlador.Envia_Propriedade_Alterada("Controlador_Configuracao")

        Me.Tela_Pai.Remove_Tela_Configuracoes_Ordem_Servico()
    End Sub
    Private Sub Tela_Movimento_Ordem_Servico_Lancamento_Configuracoes_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        e.Handled = True

        Select Case e.Key

            Case Input.Key.F2

                If Me.B_Gravar_Configuracao.IsEnabled Then
                    Me.B_Gravar_Configuracao.Focus()
                    Me.B_Gravar_Configuracao.Gravar()
                End If

            Case Input.Key.Escape

                If Me.B_Voltar.IsEnabled Then
                    Me.B_Voltar_Click()
                End If

            Case Else

                e.Handled = False

        End Select

    End Sub

    Private Sub Tela_Movimento_Ordem_Servico_Lancamento_Configuracoes_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Static jafoi As Boolean = False
        If (jafoi) Then : Exit Sub : End If
        jafoi = True

        Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

        Me._DChecker.Start()
    End Sub

    Private Sub _DChecker_DirtyChanged(ByVal sender As System.Windows.DependencyObject, ByVal e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged

        Me.B_Gravar_Configuracao.IsEnabled = e.Dirty

    End Sub
    Public Sub Grava_Log(ByVal Descricao As String,
                   ByVal Tipo As Funcoes_Util_Dados.Tipo_Log)

        Funcoes_Util_Dados.Gravar_Log(0,
                                      Me.Tela_Enum,
                                      Tipo,
                                      0,
                                      Descricao,
                                      0,
                                      0,
                                      "",
                                      Ambiente.Filial_Atual.Instancia.Ordem,
                                      0)

    End Sub
#End Region


End Class
