' Filter panel for a customer/supplier search screen. Once loaded, it finds its enclosing
' Tela_Busca_Simples and caches that screen's controller, dialog containers and search text box.
' The save and clear buttons act through the controller. Focus returns to the search box when the
' date menus close or Tab leaves the registration date. The controller and search box are checked
' for Nothing before use, because they stay unset until Loaded finds a parent.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes

Public Class CustomerSupplierSearchFilterView

#Region "Variaveis"
    ''' <summary>
    ''' Set only when the parent screen implements the customer/supplier controller interface;
    ''' otherwise it stays Nothing and both buttons do nothing.
    ''' </summary>
    Private _Controlador As Classe_Cli_For

    Private _Container_Raiz As Grid
    Private _Container_Desabilitar As Grid
    Private _TextBox_Buscar As TextBox

#End Region

#Region "Inicialização"

    Private Sub B_Gravar_Click() Handles B_Gravar.Click

        Try
            If _Controlador IsNot Nothing Then _Controlador.Controlador_Filtro.Gravar_Lista()
        Catch ex As Exception
            Dim _msg As String = "Houve o erro abaixo ao tentar gravar os filtros da tela de busca." & vbNewLine & vbNewLine & ex.Message
            Dialogo.Exibir(_Container_Raiz, _Container_Desabilitar, "Erro", _msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

    End Sub

    Private Sub B_Limpar_Click() Handles B_Limpar.Click

        If _Controlador IsNot Nothing Then _Controlador.Controlador_Filtro.Limpar_Propriedades()

    End Sub

    Private Sub MenuItem_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles MenuItem_Data_Cadastro.IsVisibleChanged, MenuItem_Data_Ultima_Compra.IsVisibleChanged

        ' NewValue is True when the menu appears, so the refresh runs only when either menu hides.
        ' Both date controls are refreshed whichever menu closed.
        If e.NewValue Then Exit Sub

        Data_Cadastro.Atualiza_Data()

        Data_Ultima_Compra.Atualiza_Data()

        If _TextBox_Buscar IsNot Nothing Then _TextBox_Buscar.Focus()

    End Sub

    Private Sub Cidade_LostFocus(sender As Object, e As RoutedEventArgs) Handles Cidade.LostFocus

        ' Pushes the typed city into its bound source as soon as focus leaves the box.
        Cidade.GetBindingExpression(TextBox.TextProperty).UpdateSource()

    End Sub

    Private Sub Data_Cadastro_KeyDown(sender As Object, e As KeyEventArgs) Handles Data_Cadastro.KeyDown

        ' Tab here moves focus to the search box instead of the next control.
        If e.Key = Key.Tab Then
            If _TextBox_Buscar IsNot Nothing Then _TextBox_Buscar.Focus()
        End If


    End Sub

    Private Sub Tela_Cli_For_Busca_Filtro_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Dim tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_Simples)(Me, Nothing)

        ' With no parent search screen, every cached field keeps its previous value or Nothing.
        If tela_Pai Is Nothing Then Exit Sub

        If TypeOf tela_Pai Is ITela_Busca_Simples_Controlador(Of Classe_Cli_For, Cli_For) Then
            _Controlador = CType(tela_Pai, ITela_Busca_Simples_Controlador(Of Classe_Cli_For, Cli_For)).Controlador
        End If

        _Container_Raiz = tela_Pai.Tela_Raiz
        _Container_Desabilitar = tela_Pai.Tela_Em_Si
        _TextBox_Buscar = tela_Pai.Buscar

    End Sub

#Region "Popup Ajuda"
    Dim _Popup_Ajuda_Tipo_Filtro As Ajuda_Tipo_Filtro_Cli_For
    Private Sub B_Ajuda_Tipo_Filtro_Cli_For_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Tipo_Filtro_Cli_For.Click

        ' A new popup is created only if none exists or the last one reports Nenhum, so repeated
        ' clicks do not open a second copy.
        If _Popup_Ajuda_Tipo_Filtro Is Nothing OrElse _Popup_Ajuda_Tipo_Filtro.Situacao = JaltaRioPopup_Situacao.Nenhum Then
            _Popup_Ajuda_Tipo_Filtro = New Ajuda_Tipo_Filtro_Cli_For
            _Popup_Ajuda_Tipo_Filtro.Mostrar(Me, B_Ajuda_Tipo_Filtro_Cli_For, Nothing)
        End If

    End Sub

#End Region

#End Region

End Class
