' Edits one collection step's description and day count through a controller that serves as the
' data context, and shows either the "call after" or the "visit after" field depending on the step
' type. A dirty checker watches the inner container, and the save button is enabled only while
' there are unsaved changes. Saving validates through the controller, hides the panel and asks the
' parent step screen to re-check its modified state. Cancelling asks before discarding changes,
' restores the step and hides the panel, then focuses Botao_Retorna_Foco. F2 and Escape trigger
' save and cancel.
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports S9_Funcoes
Imports S9_Recursos
Imports S9_Classes
Imports S9_Ambiente
Imports S9_DirtyChecker
Imports System.Windows.Input

Public Class UC_Configuracao_Somente_Descricao
    ''' <summary>
    ''' Declared WithEvents so its DirtyChanged event can drive the save button's enabled state.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker

    Private Property _Controlador As Classe_Configuracoes_Individuais_Cobranca
    Public Property Botao_Retorna_Foco As Button

    Private _Tela_Pai As Tela_Passos_De_Cobranca
    ''' <summary>
    ''' Found through Localiza_Visual_Parent and cached; while the lookup yields Nothing, it is
    ''' repeated on each access.
    ''' </summary>
    Private ReadOnly Property Tela_Pai As Tela_Passos_De_Cobranca
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Passos_De_Cobranca)(Me, Nothing)
            End If

            Return _Tela_Pai
        End Get
    End Property
    Public Sub New(ByVal Controlador As Classe_Configuracoes_Individuais_Cobranca, ByVal Tipo_Passo As Enumerador.Financeiro.Passos_Cobranca)
        ' Esta chamada é necessária para o Windows Form Designer.
        InitializeComponent()
        _Controlador = Controlador
        Me.DataContext = _Controlador

        ' From here on, the checker tracks changes inside Tela_Em_Si.
        _DChecker = New DirtyChecker
        _DChecker.Container = Tela_Em_Si
        _DChecker.Start()

        ' Visit steps show Visitar_Apos, and every other step type shows Ligar_Apos.
        If Tipo_Passo = Enumerador.Financeiro.Passos_Cobranca.Visita Then
            Ligar_Apos.Visibility = Windows.Visibility.Collapsed
            Visitar_Apos.Visibility = Windows.Visibility.Visible
        Else
            Ligar_Apos.Visibility = Windows.Visibility.Visible
            Visitar_Apos.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub 'New

    Private Sub B_Voltar_Efetuado_Click() Handles B_Voltar_Efetuado.Click
        ' If the user declines to discard unsaved changes, nothing is restored or hidden.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Efetuado, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            Exit Sub
        End If

        ' The controller's step is put back before the panel animates out.
        _Controlador.Retorna_Passo_Para_Original()

        'Animação de saida
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                            If Botao_Retorna_Foco IsNot Nothing Then
                                                                Botao_Retorna_Foco.Focus()
                                                            End If
                                                        End Sub, False, Nothing)
    End Sub

    Private Sub UC_Configuracao_Somente_Descricao_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front, and the Case Else releases it so keys other than F2
        ' and Escape keep their normal handling.
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                ' The shortcuts respect the same enabled state as the buttons, so F2 does nothing
                ' while there are no unsaved changes.
                If B_Gravar_Efetuado.IsEnabled Then
                    B_Gravar_Efetuado_Click(Nothing, Nothing)
                End If

            Case Key.Escape
                If B_Voltar_Efetuado.IsEnabled Then
                    B_Voltar_Efetuado_Click()
                End If

            Case Else
                e.Handled = False

        End Select
    End Sub

    Private Sub UC_Configuracao_Somente_Descricao_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        If Dias_Atraso.IsEnabled Then
            Dias_Atraso.Focus()
        Else
            Descricao.Focus()
        End If
    End Sub

    Private Sub B_Gravar_Efetuado_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Gravar_Efetuado.Click
        ' Focus returns to the save button after an error dialog unless a missing-field error
        ' names a specific input.
        Dim Objeto As Object = B_Gravar_Efetuado

        Try
            ' Validation throws on failure, so hiding the panel and Verifica_Modificado only run
            ' for valid data.
            _Controlador.Valida_Dados()

            Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                                Tela_Pai.Setar_Foco_Apos_Concluir_Configuracoes()
                                                            End Sub)

            Tela_Pai.Controlador.Verifica_Modificado()
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Only "Dias Atraso" and "Descrição" map to inputs; any other field name leaves the
            ' save button as the focus target.
            Select Case ex.Nome_Campo
                Case "Dias Atraso"
                    Objeto = Dias_Atraso

                Case "Descrição"
                    Objeto = Descricao

            End Select

            ' Because Objeto is typed Object, Mensagem_Erro is resolved at run time on whichever
            ' control was chosen.
            Objeto.Mensagem_Erro = ex.Message
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Tamanho:=Tamanhos_Dialogo_Modal.Pequeno_Para_Media_Dialogo, Focar_Ao_Fechar:=Objeto)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Erro", ex.Message, Focar_Ao_Fechar:=Objeto)
        End Try
    End Sub
    Private Sub _DChecker_DirtyChanged(sender As Object, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' The save button follows the dirty flag exactly, turning on with the first change and off
        ' when the data is clean again.
        B_Gravar_Efetuado.IsEnabled = e.Dirty
    End Sub
    Private _Ajuda_Passo_Ligacao As Ajuda_Passo_Ligacao
    Private _Ajuda_Passo_Visita As Ajuda_Passo_Visita
    Private Sub B_Ajuda_Tipo_Passo_Cobranca_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Tipo_Passo_Cobranca.MouseDown
        ' Steps of type "L" open the call help, and any other type opens the visit help.
        If _Controlador.Passo.Tipo_Passo = "L" Then
            ' A new popup is created only when none exists or the previous one is closed, so
            ' repeated clicks don't open duplicates.
            If _Ajuda_Passo_Ligacao Is Nothing OrElse _Ajuda_Passo_Ligacao.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.popFechado Then
                _Ajuda_Passo_Ligacao = New Ajuda_Passo_Ligacao()

                _Ajuda_Passo_Ligacao.Mostrar(Me, sender)
            End If
        Else
            If _Ajuda_Passo_Visita Is Nothing OrElse _Ajuda_Passo_Visita.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.popFechado Then
                _Ajuda_Passo_Visita = New Ajuda_Passo_Visita()

                _Ajuda_Passo_Visita.Mostrar(Me, sender)
            End If
        End If
    End Sub
End Class
