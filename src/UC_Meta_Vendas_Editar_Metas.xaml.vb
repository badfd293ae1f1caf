' A WPF user control edits all sales targets at once. Saving checks the user's permission,
' validates the adjustment through the parent screen's controller, asks for confirmation in a
' dialog, and applies the adjustment only when the user agrees. A dirty checker bound to this
' control guards the back action against unsaved edits; it is started again on load, after saving
' and after leaving. F2 and Escape route to the save and back handlers. Tela_Pai must be assigned
' before any action runs, because every action goes through it.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Excecao.Excecoes.Validacao

Public Class UC_Meta_Vendas_Editar_Metas
    Inherits System.Windows.Controls.UserControl

    Dim _Tela_Pai As Tela_Meta_Vendas
    ''' <summary>
    ''' Shared by the save and back handlers; it is bound to this control in the constructor.
    ''' </summary>
    Dim _DChecker As S9_DirtyChecker.DirtyChecker

    Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        _DChecker = New S9_DirtyChecker.DirtyChecker
        _DChecker.Container = Me
        _DChecker.Start()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub

    Public Property Tela_Pai As Tela_Meta_Vendas
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_Meta_Vendas)
            _Tela_Pai = value
        End Set
    End Property

    Private Sub UC_Meta_Vendas_Editar_Metas_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        ' Starts the checker a second time once the control is loaded, after the constructor's
        ' first start.
        _DChecker.Start()

    End Sub

    Private Sub UC_Meta_Vendas_Editar_Metas_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown

        ' Keys pressed inside a Dialogo, such as the confirmation dialog, are ignored, so F2 or
        ' Escape there does not trigger save or back again.
        Dim tela_Alerta As Dialogo = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Dialogo)(CType(e.OriginalSource, UIElement), Nothing)

        If (tela_Alerta IsNot Nothing) Then
            Exit Sub
        End If

        Dim tela As UC_Meta_Vendas_Editar_Metas = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of UC_Meta_Vendas_Editar_Metas)(CType(e.OriginalSource, UIElement), Nothing)

        If (tela IsNot Nothing) Then

            ' Handled is set first and reset only for other keys, so F2 and Escape stop here while
            ' every other key keeps routing.
            e.Handled = True

            Select Case e.Key
                Case Key.F2
                    B_Gravar_Editar_Metas_Click()

                Case Key.Escape
                    B_Voltar_Editar_Metas_Click()

                Case Else
                    e.Handled = False
            End Select


        End If

    End Sub

    Private Sub B_Gravar_Editar_Metas_Click() Handles B_Gravar_Editar_Metas.Click

        Dim str As String = String.Empty
        Dim campo As System.Windows.Controls.Control = B_Gravar_Editar_Metas
        Try

            ' If the user lacks the change permission, the method returns without showing the
            ' error dialog at the end.
            If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Meta_Vendas_Cadastro",
                   Seguranca.Classe_Segurancas.Tipo_Funcao.Alterar, B_Gravar_Editar_Metas, "", True) Then

                Exit Sub

            End If
            ' Throws Campo_Obrigatorio_Branco or Campo_Incorreto on invalid input; the catch
            ' blocks below use these to mark the offending field.
            Tela_Pai.Controlador.Validar_ValorMeta()

            Dim tela_Dialogo As New Dialogo(
                Tela_Pai.Tela_Raiz_Meta, Tela_Pai.Tela_Em_Si_Meta, "Atenção", "Tem certeza que deseja editar todas as metas de vendas?",
                New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não",
                Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Gravar_Editar_Metas, False, "", True, False)

            ' The adjustment is applied only inside this callback, so choosing "Não" changes
            ' nothing.
            AddHandler tela_Dialogo.Dialogo_Concluido,
                        Sub(d, args)

                            Try
                                If (d.Botao_Selecionado = "Não") Then
                                    Exit Sub
                                End If

                                Tela_Pai.Controlador.Reajustar_ValorMeta()
                                ' The checker is started before the back handler runs, because
                                ' that handler consults it before leaving.
                                _DChecker.Start()
                                B_Voltar_Editar_Metas_Click()

                            Catch ex As Exception
                                Dialogo.Exibir(Tela_Raiz_Editar_Metas, Tela_Em_Si_Editar_Metas, "Atenção", ex.Message,
                                       Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, campo,
                                       Nothing, "", TextAlignment.Center, False, True, False)
                            End Try
                        End Sub

            ' Returns on the normal path so the error dialog below runs only after a caught
            ' exception.
            Exit Sub

        Catch exCampo_obrigatorio As Campo_Obrigatorio_Branco
            ' Only a field named "Alteração" gets the message and focus; for other names, focus
            ' stays on the save button.
            If (exCampo_obrigatorio.Nome_Campo = "Alteração") Then
                Meta_Editar_Metas.Mensagem_Erro = exCampo_obrigatorio.Message
                campo = Meta_Editar_Metas
            End If
            str = exCampo_obrigatorio.Message
        Catch exCampo_incorreto As Campo_Incorreto
            If (exCampo_incorreto.Nome_Campo = "Reajuste") Then
                Perc_Meta.Mensagem_Erro = exCampo_incorreto.Message
                campo = Perc_Meta
            End If
            str = exCampo_incorreto.Message
        Catch ex As Exception
            str = ex.Message
        End Try

        Dialogo.Exibir(
            Tela_Raiz_Editar_Metas, Tela_Em_Si_Editar_Metas, "Atenção", str,
            Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, campo,
            Nothing, "", TextAlignment.Center, False, True, False)

    End Sub

    Private Sub B_Voltar_Editar_Metas_Click() Handles B_Voltar_Editar_Metas.Click

        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Editar_Metas, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            Exit Sub
        End If
        ' The checker is paused while the controller's values are reset and is started again after
        ' the edit screen is removed.
        _DChecker.Pausado = True
        Limpar_Tela()
        Tela_Pai.Remove_Tela_Editar_Meta()
        _DChecker.Start()

    End Sub

    ''' <summary>
    ''' Resets the edit controller to an empty adjustment type and a value of 0.
    ''' </summary>
    Sub Limpar_Tela()
        Tela_Pai.Controlador.Controlador_Editar.Tipo_Alteracao = ""
        Tela_Pai.Controlador.Controlador_Editar.Valor_Alteracao = 0

    End Sub

End Class
