' Lets the user pick sizes and colors in two grids and add the resulting grid items through the
' parent screen's controller. Tela_Pai must be set before use, since its setter wires the
' controller and every handler reaches it through the parent. The search buttons send the typed
' text to the controller's searches, and F2 and Escape act like the select and back buttons.
' Adding runs on a background task, then either shows an error dialog or closes this screen.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Public Class ProdServNotesScreen

    Private WithEvents _Controlador As Classe_ProdServ_Grade
    Private WithEvents _Dialogo_Erro As Dialogo
    Private _Espera_Circular_Adicionar As Espera_Circular

    Public Property Tela_Pai As ProdServAwaitScreen
        Get
            Return _Tela_Pai
        End Get
        Set(value As ProdServAwaitScreen)
            _Tela_Pai = value
            ' Setting the parent also hooks its controller into this WithEvents field, so events
            ' it raises can be handled here.
            _Controlador = _Tela_Pai.Controlador
        End Set
    End Property
    Private _Tela_Pai As ProdServAwaitScreen

#Region "Clicou Lupa Buscar"
    Private Sub Buscar_Tamanhos_Clicou_Lupa() Handles Buscar_Tamanhos.Clicou_Lupa
        ' The search control is read as a TextBox to pass its typed text to the size search.
        _Tela_Pai.Controlador.Pesquisar_Tamanho(CType(Buscar_Tamanhos, TextBox).Text)
    End Sub

    Private Sub Buscar_Cores_Clicou_Lupa() Handles Buscar_Cores.Clicou_Lupa
        _Tela_Pai.Controlador.Pesquisar_Cor(CType(Buscar_Cores, TextBox).Text)
    End Sub
#End Region

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        Tela_Pai.Remove_Tela_Cadastrais_Grade_Nova_Grade()
    End Sub
    Private Sub UC_ProdServ_Cadastrais_Grade_Nova_Grade_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        B_Selecionar.Focus()
    End Sub
    Private Sub UC_ProdServ_Cadastrais_Grade_Nova_Grade_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown

        ' Only F2 and Escape stay handled, even when their button is disabled; every other key is
        ' reset below so it reaches the focused control.
        e.Handled = True

        If e.Key = Key.F2 Then

            If B_Selecionar.IsEnabled Then

                B_Selecionar_Click()

            End If

        ElseIf e.Key = Key.Escape Then

            If B_Voltar.IsEnabled Then

                B_Voltar_Click()

            End If

        Else

            e.Handled = False

        End If

    End Sub

    Private Sub B_Selecionar_Click() Handles B_Selecionar.Click
        Adicionar_Itens_Grade()
    End Sub

    Private Async Sub Adicionar_Itens_Grade()

        ' Selections are copied into lists on the UI thread because WPF controls cannot be read
        ' from the background task.
        Dim Tamanho As List(Of Tamanhos) = DataGrid_Tamanhos.SelectedItems.Cast(Of Tamanhos).ToList
        Dim Cor As List(Of Cores) = DataGrid_Cores.SelectedItems.Cast(Of Cores).ToList
        Dim Itens_Grade As ObservableCollection(Of View_Prod_Serv_Grade)
        Dim mensagem_erro As String

        Await Task.Run(Sub() Itens_Grade = Tela_Pai.Controlador.Adiciona_Grades(Tamanho, Cor, mensagem_erro))

        Dispatcher.Invoke(Sub()

                              ' A message that is not blank opens a warning dialog; a blank one
                              ' closes the screen through the back-button path.
                              If mensagem_erro.Trim.Length > 0 Then

                                  _Dialogo_Erro = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", mensagem_erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Voltar, False, "", True, False)

                              Else

                                  B_Voltar_Click()

                              End If

                          End Sub)

    End Sub

End Class
