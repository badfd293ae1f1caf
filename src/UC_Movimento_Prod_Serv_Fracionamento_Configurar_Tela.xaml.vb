' Runs a configuration panel hosted inside the fractionation movement screen. On its first load it
' finds that parent screen in the visual tree and starts a dirty checker over the panel's content.
' The checker's dirty state switches the save button on and off. Saving goes through the parent's
' configuration controller, resets the checker's baseline and writes a log entry. Leaving first
' passes the checker's confirmation, then animates the panel away and puts focus back on the
' parent.
#Region "Imports"
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Data
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.String
Imports S9_Recursos
Imports S9_DirtyChecker
Imports S9_Recursos.Recursos_Padrao
Imports JaltaRio_Funcoes
Imports S9_Utilitarios_Dados
Imports GrapeCity.ActiveReports
Imports DocumentFormat.OpenXml.Drawing
Imports JaltaRioControls


#End Region

Public Class UC_Movimento_Prod_Serv_Fracionamento_Configurar_Tela

#Region "Variáveis"


    ''' <summary>
    ''' Watches Tela_Em_Si once started; its DirtyChanged event drives Button_Gravar.IsEnabled.
    ''' </summary>
    Private WithEvents _DChecker As New DirtyChecker

    ''' <summary>
    ''' Stays Nothing until the first Loaded, so handlers that use Tela_Pai depend on that load
    ''' having run.
    ''' </summary>
    Private _Tela_Pai As Tela_Movimento_Prod_Serv_Fracionamento
#End Region

#Region "Descrição"
    Public ReadOnly Property Tela_Pai As Tela_Movimento_Prod_Serv_Fracionamento
        Get
            Return _Tela_Pai
        End Get
    End Property
#End Region

#Region "Eventos"


    ''' <summary>
    ''' F2 saves only while the button is enabled, meaning there are pending changes; Escape takes
    ''' the same path as the back button, confirmation included.
    ''' </summary>
    Private Sub UC_Movimento_Prod_Serv_Fracionamento_Configuracoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.Key = Key.F2 Then

            e.Handled = True

            If Button_Gravar.IsEnabled Then

                ' Moving focus to the button first makes the focused input lose focus, so bindings
                ' that update on LostFocus push their values before the save.
                Button_Gravar.Focus()

                Button_Gravar.Gravar(False)

            End If

        ElseIf e.Key = Key.Escape Then

            e.Handled = True

            Button_Voltar_Click()

        End If


    End Sub
    Private Sub UC_Movimento_Prod_Serv_Fracionamento_Configuracoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded


        ' The focus choice runs before the one-time guard, so it is applied again on every Loaded.
        If (Ambiente.Seguranca.Habilita_Corporate = True) Then
            Atualizar_Custo.Focus()
        Else
            Button_Voltar.Focus()
        End If

        ' A Static local keeps its value per instance, so the parent lookup and checker setup
        ' happen only once.
        Static Ja_Carregado As Boolean = False

        If Ja_Carregado = True Then Exit Sub

        Ja_Carregado = True

        _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Movimento_Prod_Serv_Fracionamento)(Me, Nothing)

        ' The container has to be set before Start so the checker watches this panel's content.
        _DChecker.Container = Tela_Em_Si

        _DChecker.Start()


    End Sub
    Private Sub Button_Voltar_Click() Handles Button_Voltar.Click

        If _DChecker.Confirma_Cancelar_Alteracoes(Button_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then

            Exit Sub

        End If

        ' Hides the panel over 300 ms; the callback then focuses a parent control, using the same
        ' corporate flag as the load.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                            If (S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate = True) Then
                                                                Tela_Pai.TextBox_Codigo_Produto.Focus()
                                                            Else
                                                                Tela_Pai.Button_Limpar.Focus()
                                                            End If

                                                        End Sub, False, Nothing)


    End Sub

    Private Sub Button_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles Button_Gravar.Valida_Gravacao

        Try

            ' Configuration values are set before Salvar_Configuracoes persists them.
            Tela_Pai.Controlador.Controlador_Configuracoes.Seta_Configuracoes()


            Tela_Pai.Controlador.Controlador_Configuracoes.Salvar_Configuracoes(False)

            ' Restarting the checker makes the saved state the new clean baseline.
            _DChecker.Start()

            Dim Mensagem_Log = "Alterou a configuração "
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Movimento, S9_Classe_Dados.Util.Log.[Enum].Telas.Tela_Configuracoes_PDV, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Salvo, Mensagem_Log)

        Catch ex As Exception

            ' A failure in setting, saving, restarting or logging is reported through Ocorreu_Erro
            ' instead of being raised; steps after the failing one are skipped.
            e.Ocorreu_Erro = True

        End Try
    End Sub


    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged

        Button_Gravar.IsEnabled = e.Dirty

    End Sub

#End Region

End Class
