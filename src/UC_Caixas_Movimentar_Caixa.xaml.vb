' Manages the employees attached to a cash movement: a checkbox fades an employee list in and out,
' one button opens a multi-select employee search, and another removes the selected employees
' after a confirmation dialog. Tela_Pai must be set before any button is used, because it supplies
' the root and screen for every dialog, the side search, the DChecker and the controller that
' holds the employee list. Adding runs in two steps: the click locks the side search and opens the
' search, then the Terminou_Pesquisa_Selecao_Multipla handler unlocks it and passes the selection
' to the controller. Each add or remove then raises "Existe_Funcionarios_Movimento" on the
' controller.
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports JaltaRioControls
Imports IDS = JaltaRio_Funcoes  'Para Animações
Imports System.Windows.Media.Animation
Imports System.Windows


Public Class UC_Caixas_Movimentar_Caixa
    Inherits System.Windows.Controls.UserControl

#Region " Construtores da Classe "
    Public Sub New()
        ' This call is required by the (essential) designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region


#Region " Variáveis Locais "

    'Variáveis Recebidas:
    Public Property Tela_Pai() As Tela_Caixas

    'Ajuda:
    Private Ajuda As Ajuda_Movimentar_Caixa_Caixas    'Classe Responsável pela Ajuda

    'Campos:
    Private WithEvents _Funcionario As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)  'Busca para Funcionários



#End Region

#Region " Eventos Dentro do Formulário "

    ''' <summary>
    ''' A new help popup is created only when none exists yet or the previous one was closed, so
    ''' repeated clicks do not stack popups.
    ''' </summary>
    Private Sub B_Ajuda_Movimentar_Caixa_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Movimentar_Caixa.MouseUp

        'Verifica Ajuda:
        If Ajuda Is Nothing OrElse Ajuda.Situacao = JaltaRioPopup_Situacao.Fechada Then
            Ajuda = New Ajuda_Movimentar_Caixa_Caixas
            Ajuda.Mostrar(Me, B_Ajuda_Movimentar_Caixa)
        End If

    End Sub

    Private Sub CheckBox_Funcionarios_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles CheckBox_Funcionarios_Movimentar_Caixa.Checked

        ' The grid is made visible before the fade starts, because a collapsed element would not
        ' show the opacity animation.
        Grid_Lista_Movimentar_Caixa.Visibility = Windows.Visibility.Visible

        ' Fades the list from fully transparent (0) to opaque (1).
        IDS.Opacidade.Animar_Opacidade(Grid_Lista_Movimentar_Caixa, 0, 1, 150, 0)

    End Sub

    Private Sub CheckBox_Funcionarios_Unchecked(sender As Object, e As System.Windows.RoutedEventArgs) Handles CheckBox_Funcionarios_Movimentar_Caixa.Unchecked

        ' The grid is collapsed only in the completion callback, and only if the box is still
        ' unchecked. If the user re-checks during the fade-out, the grid that Checked made visible
        ' stays shown.
        IDS.Opacidade.Animar_Opacidade(Grid_Lista_Movimentar_Caixa, 1, 0, 150, 0, Sub() If CheckBox_Funcionarios_Movimentar_Caixa.IsChecked = False Then Grid_Lista_Movimentar_Caixa.Visibility = Windows.Visibility.Collapsed)
    End Sub

    ''' <summary>
    ''' Locks the side search while the employee search is open; it is unlocked again in the
    ''' Terminou_Pesquisa_Selecao_Multipla handler. The search is set to three records per page for
    ''' a quick list.
    ''' </summary>
    Private Sub B_Adicionar_Funcionario_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Adicionar_Funcionario_Movimentar_Caixa.Click

        'Trava Busca Lateral:
        Tela_Pai.Busca_Lateral.IsEnabled = False

        'Força Carregar DChecker:
        Tela_Pai._DChecker.Forcar_Carregar(True)

        'Chama Tela de Busca:
        _Funcionario = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)(
        "Funcionários - Busca",
            {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
            , , "Nome",
            New Tela_Funcionarios_Busca_Filtro, , , , , , , "Últimos Acessados", , True, , ,
            Ambiente.Versao_Shop.Sem_Versao,
            New Classe_Funcionarios(),
        )

        ' Photo search is turned on only while the full template is active; switching to the
        ' simple or medium template turns it off again.
        AddHandler _Funcionario.Alterou_Template, Sub(send As Object, Nome_Template As String)

                                                      'Seta Pesquisar Foto:
                                                      _Funcionario.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")

                                                  End Sub

        'Seta Como Busca Rápida:
        _Funcionario.Controlador.Controlador_Filtro.Registros_Pagina = 3

        'Exibe Tela:
        _Funcionario.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, B_Adicionar_Funcionario_Movimentar_Caixa, , New Thickness(30, 25, 30, 25), B_Adicionar_Funcionario_Movimentar_Caixa)

    End Sub

    ''' <summary>
    ''' At least one employee must be selected; otherwise a warning is shown and the method returns
    ''' without asking for confirmation.
    ''' </summary>
    Private Sub B_Apagar_Funcionario_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Apagar_Funcionario_Movimentar_Caixa.Click

        'Verifica se Algum Funcionário foi Selecionado:
        If Lista_Funcionarios_Movimentar_Caixa.SelectedItems.Count = 0 Then
            Dim Dialogo_Aviso = New S9_Funcoes.Dialogo(_Tela_Pai.Tela_Raiz,
                                                 _Tela_Pai.Tela_Em_Si,
                                                 "Remover",
                                                 "Selecione ao menos um funcionário para remover.",
                                                 Botao_Retorno_Foco:=B_Apagar_Funcionario_Movimentar_Caixa)
            Exit Sub
        End If

        'Força Carregar DChecker:
        Tela_Pai._DChecker.Forcar_Carregar(True)

        'Prepara Parametros Adicionais:
        Dim Parametros_Adicionais As New List(Of View_Caixas_Funcionarios_Movimento)
        ' Copies the current selection into a list that travels with the dialog, so the
        ' confirmation handler acts on the employees chosen at click time.
        Parametros_Adicionais.AddRange(From N As View_Caixas_Funcionarios_Movimento In Lista_Funcionarios_Movimentar_Caixa.SelectedItems Select N)

        ' "Não" is preselected, so confirming removal requires an explicit choice of "Sim".
        Dim Dialogo = New S9_Funcoes.Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover o(s) funcionário(s) selecionado(s)?",
                                             {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, Botao_Selecionado:="Não", Parametros_Adicionais:=Parametros_Adicionais, Botao_Retorno_Foco:=B_Apagar_Funcionario_Movimentar_Caixa)

        'Evento da Resposta do Diálogo:
        AddHandler Dialogo.Dialogo_Concluido, Sub(Dialogo_Mensagem As S9_Funcoes.Dialogo, Parametros As S9_Funcoes.Dialogo_Concluido_EventArgs)

                                                  'Verifica Resposta:
                                                  If Dialogo_Mensagem.Botao_Selecionado = "Não" Then Exit Sub

                                                  ' Recovers the list that was passed to the dialog as
                                                  ' Parametros_Adicionais.
                                                  Dim Funcionarios_Remover = DirectCast(Parametros.Parametros_Adicionais, List(Of View_Caixas_Funcionarios_Movimento))

                                                  'Remove Funcionários:
                                                  Try
                                                      ' Employees are removed one by one by
                                                      ' Codigo_Funcionario. If one removal throws, the
                                                      ' loop stops: earlier removals stay done and the
                                                      ' error message is shown.
                                                      For I As Integer = 0 To Funcionarios_Remover.Count - 1
                                                          _Tela_Pai.Controlador.Controlador_Funcionarios_Caixas_Movimento.Remove_Funcionario(Funcionarios_Remover(I).Codigo_Funcionario)
                                                      Next

                                                      ' Notifies the controller's listeners that the
                                                      ' existence of movement employees may have changed.
                                                      _Tela_Pai.Controlador.Envia_Propriedade_Alterada("Existe_Funcionarios_Movimento")

                                                      ' Once the list is empty, focus goes to the add
                                                      ' button instead of the delete button, which has
                                                      ' nothing left to delete.
                                                      If _Tela_Pai.Controlador.Controlador_Funcionarios_Caixas_Movimento.Lista.Count = 0 Then
                                                          Dialogo_Mensagem.Retorno_Foco = B_Adicionar_Funcionario_Movimentar_Caixa
                                                      End If
                                                  Catch ex As Exception
                                                      S9_Funcoes.Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Botao_Retorno_Foco:=B_Apagar_Funcionario_Movimentar_Caixa)
                                                  End Try

                                              End Sub

    End Sub

    ''' <summary>
    ''' The side search is unlocked first, so it is restored even when nothing was selected.
    ''' </summary>
    Private Sub _Funcionario_Terminou_Pesquisa_Selecao_Multipla(Cancelado As Boolean, Entidades_Selecionadas As List(Of Funcionarios)) Handles _Funcionario.Terminou_Pesquisa_Selecao_Multipla

        'Destrava Busca Lateral:
        Tela_Pai.Busca_Lateral.IsEnabled = True

        'Verifica Se Foi Selecionado:
        If Entidades_Selecionadas Is Nothing OrElse Entidades_Selecionadas.Count = 0 Then Exit Sub

        'Adiciona Funcionários:
        Try
            ' Hands the selected entities to the controller and then raises the same property
            ' notice used after removal.
            Tela_Pai.Controlador.Controlador_Funcionarios_Caixas_Movimento.Adiciona_Funcionarios(Entidades_Selecionadas)
            _Tela_Pai.Controlador.Envia_Propriedade_Alterada("Existe_Funcionarios_Movimento")
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Botao_Retorno_Foco:=B_Adicionar_Funcionario_Movimentar_Caixa)
        End Try

    End Sub

#End Region

End Class
