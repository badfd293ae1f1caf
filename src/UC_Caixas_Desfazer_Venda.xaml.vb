' Manages the employee list for the cash screen's "undo sale" setting. A check box fades the list
' in or out, an add button opens a multi-select employee search, and a delete button asks for
' confirmation before removing the selected rows. Both add and remove go through the parent
' screen's controller and then raise the "Existe_Funcionarios_Desfazer_Venda" change notification.
' Tela_Pai must be set before any button is used, because every handler reaches through it. The
' side search stays disabled from the moment the search opens until it finishes.
Imports System.Windows
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls
Imports S9_Recursos


Public Class UC_Caixas_Desfazer_Venda

    ''' <summary>
    ''' Holds the employee search window. It is declared WithEvents so the handler below attaches to
    ''' it, and it is replaced with a new instance on every add click.
    ''' </summary>
    Private WithEvents _Funcionario As Tela_Busca_Simples(Of _
    S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

    ''' <summary>
    ''' The side search is re-enabled first, whatever the outcome, so a cancelled or empty search
    ''' changes nothing else.
    ''' </summary>
    Private Sub _Funcionario_Terminou_Pesquisa_Selecao_Multipla(Cancelado As Boolean, Entidades_Selecionadas As List(Of Funcionarios)) Handles _Funcionario.Terminou_Pesquisa_Selecao_Multipla

        Me.Tela_Pai.Busca_Lateral.IsEnabled = True

        If Not Entidades_Selecionadas Is Nothing Then

            If Entidades_Selecionadas.Count = 0 Then Exit Sub

            Try
                ' Any exception from the controller is shown as a dialog with its message, and
                ' focus returns to the add button.
                Me.Tela_Pai.Controlador.Controlador_Funcionarios_Caixas_Desfazer_Venda.Adiciona_Funcionarios(Entidades_Selecionadas)

                Me.Tela_Pai.Controlador.Envia_Propriedade_Alterada("Existe_Funcionarios_Desfazer_Venda")

            Catch ex As Exception
                Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Me.B_Adicionar_Funcionario_Desfazer_Venda, Nothing, "", TextAlignment.Center, False, True, False)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' The parent screen supplies the controller, the side search, and the root and screen elements
    ''' that every dialog needs.
    ''' </summary>
    Private _Tela_Pai As Tela_Caixas
    Public Property Tela_Pai As Tela_Caixas
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_Caixas)
            _Tela_Pai = value
        End Set
    End Property

    Private Sub B_Ajuda_Desfazer_Venda_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Desfazer_Venda.MouseUp

        ' The Static variable keeps one help popup across clicks. A new one is created only when
        ' none exists or the last one was closed, so repeated clicks do not stack popups.
        Static ddt As Ajuda_Desfazer_Venda_Caixas

        If ddt Is Nothing OrElse ddt.Situacao = JaltaRioPopup_Situacao.Foi_Fechado Then
            ddt = New Ajuda_Desfazer_Venda_Caixas
            ddt.Mostrar(Me, B_Ajuda_Desfazer_Venda, Nothing)
        End If

    End Sub

    Private Sub CheckBox_Funcionarios_Checked(senTEder As Object, e As RoutedEventArgs) Handles CheckBox_Funcionarios_Desfazer_Venda.Checked

        ' The grid must be visible before the fade from 0 to 1 over 150 ms starts, or the
        ' animation would not be seen.
        Me.Grid_Lista_Desfazer_Venda.Visibility = Visibility.Visible

        Animar_Opacidade(Me.Grid_Lista_Desfazer_Venda, 0, 1, 150, 0, Nothing, True)

    End Sub

    Private Sub CheckBox_Funcionarios_Unchecked(sender As Object, e As RoutedEventArgs) Handles CheckBox_Funcionarios_Desfazer_Venda.Unchecked

        ' The grid is collapsed only after the fade-out finishes, through the callback.
        Animar_Opacidade(Me.Grid_Lista_Desfazer_Venda, 1, 0, 150, 0, AddressOf Quando_CheckBox_Funcionarios_Desfazer_Vendas_Unchecked, True)

    End Sub

    Private Sub Quando_CheckBox_Funcionarios_Desfazer_Vendas_Unchecked()

        ' The box is checked again because the user may re-check it during the 150 ms fade.
        ' Without this test, the grid would collapse while it is checked.
        If Me.CheckBox_Funcionarios_Desfazer_Venda.IsChecked = False Then
            Me.Grid_Lista_Desfazer_Venda.Visibility = Visibility.Collapsed
        End If

    End Sub

    Private Sub B_Adicionar_Funcionario_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Funcionario_Desfazer_Venda.Click

        'Trava Busca Lateral
        Me.Tela_Pai.Busca_Lateral.IsEnabled = False

        ' The search offers three templates. The handler attached below turns photo lookup on only
        ' for the complete one.
        Me._Funcionario = New Tela_Busca_Simples(Of _
            S9DbContext, _
            Funcionarios, _
            Funcionarios, _
            Classe_Funcionarios, _
            Tela_Funcionarios _
            )("Funcionários - Busca", {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "", _
            "", "Nome", New Tela_Funcionarios_Busca_Filtro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, _
            Ambiente.Versao_Shop.IxlaDex, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)

        AddHandler Me._Funcionario.Alterou_Template, _
        Sub(send As Object, Nome_Template As String)

            ' For example, switching to "Busca_Media_Funcionarios" sets Pesquisar_Fotos to False.
            Me._Funcionario.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"

        End Sub

        'Força carregar pois não está utilizando o controle de carregamento da classe de dados
        Me.Tela_Pai._DChecker.Forcar_Carregar(True)

        With Me._Funcionario.Controlador.Controlador_Filtro
            .Registros_Pagina = 3
        End With

        ' Selection opens anchored to the add button, and focus returns there afterwards.
        Me._Funcionario.Abrir_Selecao(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, B_Adicionar_Funcionario_Desfazer_Venda, "", New Thickness(30, 25, 30, 25), B_Adicionar_Funcionario_Desfazer_Venda, True, True, True, True, True)

    End Sub

    Private Sub B_Apagar_Funcionario_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Funcionario_Desfazer_Venda.Click

        ' With no rows selected, only a warning is shown and nothing is removed.
        If Me.Lista_Funcionarios_Desfazer_Venda.SelectedItems.Count = 0 Then

            Dim Aviso As New Dialogo(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos um funcionário para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Me.B_Apagar_Funcionario_Desfazer_Venda, False, "", True, False)

            Exit Sub

        End If

        'Força carregar pois não está utilizando o controle de carregamento da classe de dados
        Me.Tela_Pai._DChecker.Forcar_Carregar(True)

        Dim Itens_Apagar As New List(Of View_Caixas_Funcionarios_Desfazer_Venda)

        ' The selection is copied now and handed to the dialog as additional parameters, so the
        ' handler removes exactly these rows even if the selection changes while the dialog is
        ' open.
        Itens_Apagar.AddRange(From A As View_Caixas_Funcionarios_Desfazer_Venda In Me.Lista_Funcionarios_Desfazer_Venda.SelectedItems)

        Dim D As New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover o(s) funcionário(s) selecionado(s)?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Grande, Itens_Apagar, Me.B_Apagar_Funcionario_Desfazer_Venda, False, "", True, False)

        AddHandler D.Dialogo_Concluido, _
        Sub(Dialogo_Mensagem As Dialogo, Parametros As Dialogo_Concluido_EventArgs)

            ' Only "Não", which is also the default button, cancels. Any other result goes on with
            ' the removal.
            If Dialogo_Mensagem.Botao_Selecionado = "Não" Then Exit Sub

            Dim Itens As List(Of View_Caixas_Funcionarios_Desfazer_Venda) = Parametros.Parametros_Adicionais

            Try
                For I As Integer = 0 To Itens.Count - 1

                    ' Rows are removed one at a time by employee code. An exception stops the
                    ' loop, skips the notification and shows its message instead.
                    Me._Tela_Pai.Controlador.Controlador_Funcionarios_Caixas_Desfazer_Venda.Remove_Funcionario(Itens(I).Codigo_Funcionario)

                Next

                Me._Tela_Pai.Controlador.Envia_Propriedade_Alterada("Existe_Funcionarios_Desfazer_Venda")

                ' Once the list is empty, focus goes to the add button, since the delete button
                ' has nothing left to act on.
                If Me._Tela_Pai.Controlador.Controlador_Funcionarios_Caixas_Desfazer_Venda.Lista.Count = 0 Then
                    Dialogo_Mensagem.Retorno_Foco = Me.B_Adicionar_Funcionario_Desfazer_Venda
                End If

            Catch ex As Exception
                Dialogo.Exibir(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Me.B_Apagar_Funcionario_Desfazer_Venda, Nothing, "", TextAlignment.Center, False, True, False)
            End Try

        End Sub

    End Sub
End Class
