' Lets the user edit the shipping data (date, mode and number) of a Movimento_Envio_Avulso that is
' bound as the DataContext. A DirtyChecker watching Tela_Raiz switches B_Gravar on and off as
' fields change. Saving checks insert or edit permission and hands the movement to the grandparent
' screen's Controlador. It then logs the action and restarts the checker so the saved values count
' as clean. Going back asks for confirmation while changes are pending, hides the control and
' refreshes the parent's list.
Imports System.Windows.Controls
Imports S9_DirtyChecker
Imports System.Windows
Imports System.Windows.Input

Public Class UC_Envio_Avulso_Saidas_Vendas_Dados_Envio

#Region " Propriedades "

    Public Property Tela_Pai As UC_Envio_Avulso_Saidas_Vendas
    Public Property Movimento As S9_Classes.Movimento_Envio_Avulso
    Dim Numero_Envio_Inicial As String

#End Region

#Region " Funções Locais "

    Public Sub New(Tela_Pai As UC_Envio_Avulso_Saidas_Vendas, Movimento As S9_Classes.Movimento_Envio_Avulso)
        InitializeComponent()

        Me.Tela_Pai = Tela_Pai
        Me.Movimento = Movimento

        ' XAML bindings edit this movement object directly, and the save passes the same instance
        ' to the controller.
        DataContext = Movimento

    End Sub

    Private WithEvents _DChecker As DirtyChecker

    ''' <summary>
    ''' Save is enabled only while unsaved changes exist, so the F2 shortcut is also ignored when
    ''' nothing has changed.
    ''' </summary>
    Private Sub _DChecker_DirtyChanged(sender As Windows.DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        Me.B_Gravar.IsEnabled = e.Dirty
    End Sub

#End Region

#Region " Eventos do Controle "

    Private Sub UC_Envio_Avulso_Saidas_Vendas_Dados_Envio_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Handled stays False in every branch, so keys keep routing to ancestors even after F2 or
        ' Escape acts.
        e.Handled = False
        Select Case e.Key
            Case Key.F2


                If Me.B_Gravar.IsEnabled = True Then
                    ' Focus moves off the field being edited before the save runs.
                    Me.B_Gravar.Focus()
                    Me.B_Gravar.Gravar(False)
                End If

            Case Key.Escape

                If Me.B_Voltar.IsEnabled = True Then
                    Me.B_Voltar.Focus()
                    B_Voltar_Click()
                End If

            Case Else
                e.Handled = False
        End Select


    End Sub

    Private Sub UC_Envio_Avulso_Saidas_Vendas_Dados_Envio_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method is kept per instance, so the setup below runs only
        ' on the first Loaded even if WPF raises Loaded again.
        Static Dummy As Boolean = False

        If Dummy = False Then

            Dummy = True

            _DChecker = New DirtyChecker()
            _DChecker.Container = Tela_Raiz
            _DChecker.Start()

            ' Captured on load and refreshed after each save; empty means the shipment had no
            ' number, so saving needs insert rather than edit permission.
            Numero_Envio_Inicial = Me.Numero_Envio.Text

            ' Moves keyboard focus to the first focusable control inside this one.
            MoveFocus(New Input.TraversalRequest(Input.FocusNavigationDirection.Next))

        End If
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        Dim Controle_Focar As Control = B_Gravar
        Dim Mensagem As String = ""

        Try

            Dim armazena_num As String = Numero_Envio_Inicial

            ' Consultar_Seguranca returns False when permission is denied; the handler then exits
            ' before reaching the message dialog at the end.
            If S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem, "Dados_Envio", If(armazena_num = "", S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Incluir, S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Editar), B_Gravar, "", True) = False Then
                e.Ocorreu_Erro = True
                Exit Sub
            End If

            Tela_Pai.Tela_Pai.Controlador.Atualizar_Dados_Envio_Saida(Movimento)

            Dim Acao As String = "Lançou dados de envio da sequência " & Me.Movimento.Sequencia

            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Movimentos, S9_Classe_Dados.Util.Log.Enum.Telas.UC_Expedicao, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.GRAVAR, Acao)

            ' Restarting takes the current values as the new baseline, so the DirtyChanged event
            ' turns save off again.
            _DChecker.Start()

            Numero_Envio_Inicial = Me.Numero_Envio.Text

            ' On success this skips the error dialog below.
            Exit Sub

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            Mensagem = ex.Message
            ' Maps the reported field name to its control for focus and a warning; any other name
            ' leaves focus on B_Gravar.
            Select Case ex.Nome_Campo

                Case "Data de Envio"
                    Controle_Focar = Me.Data_Envio
                    Me.Data_Envio.Mensagem_Atencao = ex.Message
                Case "Modo de Envio"
                    Controle_Focar = Me.Modo_Envio
                    Me.Modo_Envio.Mensagem_Atencao = ex.Message
                Case "Número de Envio"
                    Controle_Focar = Me.Numero_Envio
                    Me.Numero_Envio.Mensagem_Atencao = ex.Message
            End Select

        Catch ex As Exception
            e.Ocorreu_Erro = True
            Mensagem = ex.Message
        End Try

        ' Reached only after a caught exception.
        S9_Funcoes.Dialogo.Exibir(Me.Tela_Pai.Tela_Pai.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, Controle_Focar, Nothing, "", TextAlignment.Center, False, True, False)

    End Sub

#Region "Vendas"

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' Returns False when changes are pending and the user chooses to stay.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Voltar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me,
                                               300,
                                               0,
                                               True,
                                               Sub() Me.Tela_Pai.B_Lancar_Dados.Focus(),
                                               False,
                                               Nothing)


        ' Runs as soon as the hide starts, not when the animation's callback refocuses
        ' B_Lancar_Dados.
        Tela_Pai.Buscar_Saidas()
    End Sub

#End Region

#End Region

End Class
