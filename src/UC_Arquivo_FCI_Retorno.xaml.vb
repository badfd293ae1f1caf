' A WPF user control that lets the user pick a return file, has the controller load it, and saves
' the products it yields. The controller is bound as DataContext, so the screen shows its state,
' and a path picked in the dialog is written into it before loading. Load and save return an error
' string, empty on success, which is shown in a modal dialog on the parent screen. Tela_Pai must
' therefore be assigned before any button is used.
Imports System.Windows

Public Class UC_Arquivo_FCI_Retorno

#Region "Propriedades"

    ''' <summary>
    ''' Created inline so the constructor can bind it. Assigning a new controller later would leave
    ''' DataContext pointing at the old one.
    ''' </summary>
    Property Controlador As S9_Classes.Classe_Arquivo_FCI_Retorno = New S9_Classes.Classe_Arquivo_FCI_Retorno
    Property Tela_Pai As FciFileScreen

    Private _Espera_Circular_Carregar_Arquivo As S9_Funcoes.Espera_Circular
#End Region


#Region "Construtor"

    Sub New()
        InitializeComponent()
        DataContext = Controlador
    End Sub

#End Region


#Region "Funções"

    ''' <summary>
    ''' Async Sub, so the click handler returns before loading finishes. A null or empty result
    ''' means success and shows nothing.
    ''' </summary>
    Private Async Sub Carregar_Arquivo_Retorno()

        Dim _Erro As String = ""

        _Erro = Await Controlador.Carregar_Arquivo_Retorno()

        If Not String.IsNullOrEmpty(_Erro) Then

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz_Arquivo_FCI, Tela_Pai.Tela_Em_Si_Arquivo_FCI, "Atenção", _Erro, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, Caminho_Arquivo, Nothing, "", TextAlignment.Center, False, True, False)

        End If


    End Sub

    ''' <summary>
    ''' On success, a confirmation dialog is shown instead of the error dialog.
    ''' </summary>
    Public Async Sub Gravar_Produtos()

        Dim _Erro As String = ""

        _Erro = Await Controlador.Gravar()

        If Not String.IsNullOrEmpty(_Erro) Then

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz_Arquivo_FCI, Tela_Pai.Tela_Em_Si_Arquivo_FCI, "Atenção", _Erro, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)

        Else
            ' Mensagem de confirmação

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz_Arquivo_FCI, Tela_Pai.Tela_Em_Si_Arquivo_FCI, "Atenção", "Produtos Gravados com Sucesso!", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)

        End If


    End Sub

    Public Sub Limpar_Campos()
        Controlador.Limpar_Campos()
        Caminho_Arquivo.Mensagem_Erro = String.Empty
        B_Abrir_Arquivo.Focus()
    End Sub

#End Region

#Region "Eventos"

    Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click
        Gravar_Produtos()
    End Sub


    Private Sub B_Abrir_Arquivo_Click(sender As Object, e As RoutedEventArgs) Handles B_Abrir_Arquivo.Click

        Dim _Open_Dialog As New System.Windows.Forms.OpenFileDialog

        _Open_Dialog.Multiselect = False
        _Open_Dialog.InitialDirectory = S9_Ambiente.Ambiente.Sistema.StartUpPath

        ' Cancel or an empty file name leaves the controller's current path unchanged.
        If _Open_Dialog.ShowDialog <> System.Windows.Forms.DialogResult.Cancel AndAlso Not String.IsNullOrEmpty(_Open_Dialog.FileName) Then
            Controlador.Caminho_Arquivo = _Open_Dialog.FileName
            Caminho_Arquivo.Mensagem_Erro = String.Empty
        End If

        ' Runs even after a cancel, reloading whatever path the controller already holds.
        Carregar_Arquivo_Retorno()

    End Sub

    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click
        Limpar_Campos()
    End Sub

#End Region


End Class
