' Runs a service-order attendance panel whose bindings point at a Classe_Ticket_OS_Relatorio built
' from the given sequence number. On first load a DirtyChecker starts watching Tela_Raiz, and it
' keeps Gravar enabled only while there are changes. Saving writes the scheduling-settings line
' and restarts the checker. Escape or Voltar animate the panel out and raise Fechou_Tela for the
' owner, while F2 saves only when Gravar is enabled.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class UC_Movimento_Ordem_Servico_Ordem_Atendimento

    Private _Controlador As Classe_Ticket_OS_Relatorio

#Region "Variáveis Locais"

    Public Event Fechou_Tela()
    ''' <summary>
    ''' Stays Nothing until the first Loaded, so saving before then fails at Start and is reported
    ''' as an error.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker

#End Region

#Region "Construtores"

    Public Sub New(ByVal Sequencia As Integer)

        ' Esta chamada é exigida pelo Windows Form Designer.
        InitializeComponent()

        ' Adicione quaisquer inicializações após a chamada InitializeComponent().
        Me._Controlador = New Classe_Ticket_OS_Relatorio(Sequencia)

        Me.DataContext = _Controlador

    End Sub


#End Region

#Region "Eventos"

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        ' Marking the event handled tells B_Gravar that this handler does the saving itself.
        e.Handled = True
        'para gravar
        Try
            Me._Controlador.Controlador_Configuracoes_Ordem_Agendamento.Gravar_Linha()

            ' Start is called again, as on load, so tracking begins anew from the just-saved
            ' values.
            Me._DChecker.Start()

        Catch ex As Exception
            ' Any failure in saving or restarting is swallowed here and reported only through this
            ' flag, and the checker is not restarted.
            e.Ocorreu_Erro = True
        End Try


    End Sub

    Private Sub btnImprimir_Click(sender As Object, e As RoutedEventArgs) Handles btnImprimir.Click
        ' Runs the controller's search with no filter object, zero and all flags false.
        Me._Controlador.Executa_Pesquisa(Nothing, 0, False, False, False, False, False)

    End Sub

    Private Sub UC_Movimento_Ordem_Servico_Ordem_Atendimento_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        Select Case e.Key

            Case Key.Escape
                'para redirecionar o escape para fechar a tela
                e.Handled = True

                Me.Fecha_Tela()

            Case Key.F2
                e.Handled = True

                'para gravar
                If Me.B_Gravar.IsEnabled = True Then
                    Me.B_Gravar.Gravar(False)
                End If

        End Select
    End Sub

    Private Sub UC_Movimento_Ordem_Servico_Ordem_Atendimento_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Static jProcessado As Boolean
        If jProcessado = True Then Exit Sub
        jProcessado = True

        Me._DChecker = New DirtyChecker
        Me._DChecker.Container = Me.Tela_Raiz
        Me._DChecker.Start()


        'para focar no texto numero
        Me.Texto1.Focus()

    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        '------------------------------------------------------------------------------------------
        'responsável por habilitar/desabilitar o botão gravar
        '------------------------------------------------------------------------------------------
        Me.B_Gravar.IsEnabled = e.Dirty

    End Sub

    Private Sub btnVoltar_Click(sender As Object, e As RoutedEventArgs) Handles btnVoltar.Click
        Me.Fecha_Tela()
    End Sub

    Private Sub Fecha_Tela()
        '------------------------------------------------------------------------------------------
        'para fechar a tela
        '------------------------------------------------------------------------------------------
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)

    End Sub

#End Region

End Class
