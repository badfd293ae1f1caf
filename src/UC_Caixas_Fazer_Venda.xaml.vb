' A user control that manages the employees attached to a sale on the cash register screen. To add
' employees, it opens an employee search popup; the selected records go to the parent screen's
' controller, which then raises a change for "Existe_Funcionarios_Fazer_Venda". To remove
' employees, it asks for confirmation in a dialog that carries the selected rows, and removes each
' one by employee code when the dialog completes. Every handler reaches the root window, the
' controller and the side search through Tela_Pai, so it must be set before any button is used. A
' checkbox fades the employee list in and out, and the help popup is rebuilt only when none is
' showing.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Windows.Controls.Primitives
Imports S9_Classe_Dados
Imports S9_Classes

Public Class UC_Caixas_Fazer_Venda

    ''' <summary>
    ''' The removal code uses _Tela_Pai, which is this auto-property's backing field, so both names
    ''' refer to the same parent screen.
    ''' </summary>
    Public Property Tela_Pai As Tela_Caixas

#Region "Objetos Aba"

    ''' <summary>
    ''' WithEvents lets the Handles clause on the selection handler follow whichever search instance
    ''' was created most recently; each add click replaces it.
    ''' </summary>
    Private WithEvents _Funcionario As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

#End Region

#Region "Eventos Aba"

#Region "Sair do Mouse Up dos Objetos"

    Private Sub B_Adicionar_Funcionario_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Funcionario_Fazer_Venda.Click

        ' The side search stays disabled while the popup is open; it is re-enabled only in the
        ' selection-finished handler.
        Tela_Pai.Busca_Lateral.IsEnabled = False

        ' These are the template names in the order the search popup receives them; the third name
        ' is also tested in the Alterou_Template handler below.
        Dim Templates(2) As String
        Templates(0) = "Busca_Simples_Funcionarios"
        Templates(1) = "Busca_Media_Funcionarios"
        Templates(2) = "Busca_Completa_Funcionarios"

        _Funcionario = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)(
                            "Funcionários - Busca", Templates, "", "", "Nome", New Tela_Funcionarios_Busca_Filtro(),
                            Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                            S9_Ambiente.Ambiente.Versao_Shop.Todas, New Classe_Funcionarios(False, False),
                            Nothing, Nothing, "", Nothing)

        ' Photo search is turned on only for the full template; for example, switching to
        ' "Busca_Media_Funcionarios" sets Pesquisar_Fotos to False.
        AddHandler _Funcionario.Alterou_Template, Sub(send As Object, Nome_Template As String) _Funcionario.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")

        Tela_Pai._DChecker.Forcar_Carregar(True)

        With _Funcionario.Controlador.Controlador_Filtro
            ' The filter shows three records per page in this popup.
            .Registros_Pagina = 3
        End With

        _Funcionario.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, B_Adicionar_Funcionario_Fazer_Venda, "",
                                   New Thickness(30, 25, 30, 25), B_Adicionar_Funcionario_Fazer_Venda,
                                   True, True, True, True, True)

    End Sub

    Private Sub _Funcionario_Terminou_Pesquisa_Selecao_Multipla(Cancelado As Boolean,
                                                                Entidades_Selecionadas As List(Of Funcionarios)) Handles _Funcionario.Terminou_Pesquisa_Selecao_Multipla

        ' The side search is re-enabled before the empty-result checks, so it is restored even
        ' when the search is cancelled or nothing is chosen.
        Tela_Pai.Busca_Lateral.IsEnabled = True
        ' A Nothing list or an empty list returns without touching the controller or raising the
        ' property change.
        If Entidades_Selecionadas Is Nothing Then : Exit Sub : End If
        If Entidades_Selecionadas.Count = 0 Then : Exit Sub : End If

        Try

            Tela_Pai.Controlador.Controlador_Funcionarios_Caixas_Fazer_Venda.Adiciona_Funcionarios(Entidades_Selecionadas)
            ' The notification runs only after a successful add, so bindings on
            ' Existe_Funcionarios_Fazer_Venda see the new list; if the add throws, it is skipped
            ' and the message is shown with focus returning to the add button.
            Tela_Pai.Controlador.Envia_Propriedade_Alterada("Existe_Funcionarios_Fazer_Venda")

        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                      "Atenção", ex.Message, Nothing, Nothing, False, "",
                                      S9_Funcoes.Tamanhos_Dialogo_Modal.Media, Nothing,
                                      B_Adicionar_Funcionario_Fazer_Venda, Nothing, "",
                                      TextAlignment.Center, False, True, False)
        End Try

    End Sub

#End Region

#Region "Dentro do Mouse Up dos Objetos"

    Private Sub B_Apagar_Funcionario_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Funcionario_Fazer_Venda.Click

        Dim Dialogo_Apagar As S9_Funcoes.Dialogo

        ' With no rows selected, only a warning is shown and no confirmation dialog is created.
        If Me.Lista_Funcionarios_Fazer_Venda.SelectedItems.Count = 0 Then

            Dim Dialogo_Aviso As New S9_Funcoes.Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si,
                                                        "Remover",
                                                        "Selecione ao menos um funcionário para remover.",
                                                        Nothing, Nothing, False, "",
                                                        S9_Funcoes.Tamanhos_Dialogo_Modal.Media, Nothing,
                                                        B_Apagar_Funcionario_Fazer_Venda, False, "", True, False)

            Exit Sub
        End If

        Me.Tela_Pai._DChecker.Forcar_Carregar(True)

        Dim Entidades As New List(Of View_Caixas_Funcionarios_Fazer_Venda)
        ' Every selected item must be a View_Caixas_Funcionarios_Fazer_Venda, or the cast throws;
        ' the new list holds the selection as it was when the click happened.
        Entidades.AddRange(From A In Me.Lista_Funcionarios_Fazer_Venda.SelectedItems Select CType(A, View_Caixas_Funcionarios_Fazer_Venda))

        '2º -> Preencher com o botões do Messagebox
        Dim Botoes(1) As String
        Botoes(0) = "Sim"
        Botoes(1) = "Não"

        '3º -> Escolher o Estilo de cada botão
        Dim Estilo(1) As String
        Estilo(0) = "Estilo_Botao_Apagar"
        Estilo(1) = "Estilo_Botao_Busca"

        '3º -> Exibir a tela como Dialog
        Dialogo_Apagar = New S9_Funcoes.Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si,
                                                "Remover", "Deseja realmente remover o(s) funcionário(s) selecionado(s)?",
                                                Botoes, Estilo, False, "Não",
                                                S9_Funcoes.Tamanhos_Dialogo_Modal.Media, Entidades,
                                                B_Apagar_Funcionario_Fazer_Venda, False, "", True, False)
        ' The handler is attached after the dialog is built and reads the rows back from
        ' Parametros_Adicionais rather than from the list's current selection.
        AddHandler Dialogo_Apagar.Dialogo_Concluido, AddressOf _Dialogo_Apagar_Concluido

    End Sub
    Private Sub _Dialogo_Apagar_Concluido(Dialogo_Mensagem As S9_Funcoes.Dialogo, Parametros As S9_Funcoes.Dialogo_Concluido_EventArgs)

        ' Only an exact "Não" cancels; any other selected button text goes on to remove the rows.
        If Dialogo_Mensagem.Botao_Selecionado = "Não" Then : Exit Sub : End If

        Dim Entidades As List(Of View_Caixas_Funcionarios_Fazer_Venda) = Parametros.Parametros_Adicionais

        Try

            ' Rows are removed one at a time by Codigo_Funcionario; if one throws, earlier
            ' removals stay done and the property change below is skipped.
            For Item = 0 To Entidades.Count - 1
                Me._Tela_Pai.Controlador.Controlador_Funcionarios_Caixas_Fazer_Venda.Remove_Funcionario(Entidades(Item).Codigo_Funcionario)
            Next
            _Tela_Pai.Controlador.Envia_Propriedade_Alterada("Existe_Funcionarios_Fazer_Venda")

            ' Once no employees remain, focus goes back to the add button instead of the delete
            ' button.
            If Me._Tela_Pai.Controlador.Controlador_Funcionarios_Caixas_Fazer_Venda.Lista.Count = 0 Then
                Dialogo_Mensagem.Retorno_Foco = B_Adicionar_Funcionario_Fazer_Venda
            End If

        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si,
                                      "Atenção", ex.Message, Nothing, Nothing, False, "",
                                      S9_Funcoes.Tamanhos_Dialogo_Modal.Media, Nothing,
                                      B_Apagar_Funcionario_Fazer_Venda, Nothing, "",
                                      TextAlignment.Center, False, True, False)
        End Try

    End Sub

#End Region

#End Region

#Region "Definições Tela Vendas"

#Region "Campos"

    Private _Ajuda_Fazer_Venda As Ajuda_Fazer_Venda_Caixas

#End Region

#Region "Eventos"


    Private Sub B_Ajuda_Fazer_Venda_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Fazer_Venda.MouseUp

        ' A new popup is created only when none exists or the last one is hidden, so repeated
        ' clicks do not stack popups.
        If Me._Ajuda_Fazer_Venda Is Nothing OrElse
           Me._Ajuda_Fazer_Venda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Oculto Then

            Me._Ajuda_Fazer_Venda = New Ajuda_Fazer_Venda_Caixas
            Me._Ajuda_Fazer_Venda.Mostrar(Me, B_Ajuda_Fazer_Venda, Nothing)

        End If

    End Sub

    Private Sub CheckBox_Funcionarios_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBox_Funcionarios_Fazer_Venda.Checked
        ' The grid is made visible first so that the fade from 0 to 1 can be seen.
        Me.Grid_Lista_Fazer_Venda.Visibility = Windows.Visibility.Visible
        JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Grid_Lista_Fazer_Venda, 0, 1, 150, 0, Nothing, True)
    End Sub
    Private Sub CheckBox_Funcionarios_Unchecked(sender As Object, e As RoutedEventArgs) Handles CheckBox_Funcionarios_Fazer_Venda.Unchecked
        JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Grid_Lista_Fazer_Venda, 1, 0, 150, 0,
                                                     Sub()
                                                         ' The grid is collapsed only after the fade ends and
                                                         ' only if the box is still unchecked, so re-checking
                                                         ' during the fade leaves it visible.
                                                         If CheckBox_Funcionarios_Fazer_Venda.IsChecked = False Then
                                                             Grid_Lista_Fazer_Venda.Visibility = Windows.Visibility.Collapsed
                                                         End If
                                                     End Sub, True)
    End Sub
#End Region

#End Region


End Class
