Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Input

''' <summary>
''' The list of cheques (their CMC-7 keys, read or typed) or of carnê slips (the bar code of each slip, the
''' account's number) the accounts search looks for: the accounts search opens it from its cheque and carnê
''' buttons, and Buscar searches only the accounts listed.
''' </summary>
Public Class ChequeCarneSearchView

    Private ReadOnly _Cheques As Boolean
    Private ReadOnly _Tela_Pai As AccountsSearchScreen
    Private ReadOnly _Numeros As New ObservableCollection(Of String)

    Public Sub New(Cheques As Boolean, Tela_Pai As AccountsSearchScreen)
        InitializeComponent()
        _Cheques = Cheques
        _Tela_Pai = Tela_Pai
        Titulo.Text = If(Cheques, "Buscar Cheques", "Buscar Carnês")
        Lista.ItemsSource = _Numeros
    End Sub

    Private Sub Adicionar()
        Dim Texto As String = Numero.Text.Trim()
        ' A carnê slip's bar code is its account's number padded with zeros.
        If Not _Cheques Then Texto = Texto.TrimStart("0"c)
        If Texto <> "" AndAlso Not _Numeros.Contains(Texto) Then _Numeros.Add(Texto)
        Numero.Text = ""
        Numero.Focus()
    End Sub

    Private Sub Numero_KeyDown(sender As Object, e As KeyEventArgs) Handles Numero.KeyDown
        If e.Key = Key.Enter Then
            e.Handled = True
            Adicionar()
        End If
    End Sub

    Private Sub B_Adicionar_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar.Click
        Adicionar()
    End Sub

    Private Sub B_Remover_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover.Click
        If Lista.SelectedItem IsNot Nothing Then _Numeros.Remove(CStr(Lista.SelectedItem))
    End Sub

    Private Sub B_Buscar_Click(sender As Object, e As RoutedEventArgs) Handles B_Buscar.Click
        If _Numeros.Count = 0 Then
            Numero.Focus()
            Exit Sub
        End If
        With _Tela_Pai.Controlador.Pesquisa_Filtro
            .Lista_Cheques_Carnes.Clear()
            .Lista_Cheques_Carnes.AddRange(_Numeros)
        End With
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() _Tela_Pai.B_Buscar_Contas_Rec_Busca_Click(), False, Nothing)
    End Sub

    Private Sub B_Cancelar_Click(sender As Object, e As RoutedEventArgs) Handles B_Cancelar.Click
        _Tela_Pai.Controlador.Pesquisa_Filtro.Lista_Cheques_Carnes.Clear()
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
    End Sub

End Class
