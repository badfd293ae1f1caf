' Runs a dockable screen for maintaining stored documents, with its controller bound as the
' DataContext. A search, started by Buscar or F11, first shows a circular wait indicator. The
' controller's Pesquisa_Concluida event then removes the indicator, loads the summary data and
' reports any error. Automatic removal is confirmed through a dialog, and its answer arrives later
' through that dialog's Dialogo_Concluido event. Changing dates opens a separate panel over the
' screen.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Ambiente

Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports System.Windows.Threading

''' <summary>
''' Interaction logic for Tela_Documentos_Manutencao.xaml
''' </summary>
Partial Public Class DocumentosManutencaoScreen
    Inherits JaltaRioTela_Acoplavel

#Region "Propiedades"
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return Enumerador.Tela_Origem_Logs.Escritorio_Aba_Documentos_Manutencao
        End Get
    End Property
#End Region

    Private WithEvents _Dialogo_Remover_Automatico As Dialogo
    Private WithEvents _Controlador As Classe_Documentos_Manutencao
    ''' <summary>
    ''' Created on first access, and the constructor reads it, so the WithEvents field exists and
    ''' its Pesquisa_Concluida handler is wired before any search runs.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_Documentos_Manutencao
        Get
            If _Controlador Is Nothing Then _Controlador = New Classe_Documentos_Manutencao
            Return _Controlador
        End Get
    End Property
#Region "Inicializações"
    Public Sub New()
        InitializeComponent()
        DataContext = Controlador
    End Sub
#End Region
#Region "Eventos"
#Region "KeyDown"
    Private Sub Tela_Documentos_Manutencao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front and reset in Case Else, so keys this screen doesn't use keep
        ' routing to parents.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Key.F11
                ' The shortcut obeys the button's enabled state, so F11 cannot start a search the
                ' button itself would refuse.
                If B_Buscar.IsEnabled Then
                    B_Buscar_Click()
                End If
            Case Key.Escape
                If Me.IsEnabled Then Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub
#End Region
#Region "Loaded"
    Private Sub Tela_Documentos_Manutencao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Static Loaded As Boolean = False

        If Loaded Then Exit Sub
        Loaded = True
    End Sub
#End Region
#End Region
    Private Sub _Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida
        e.Handled = True
        ' Marshals the work onto the UI thread's dispatcher, so the controller may raise the event
        ' from another thread.
        Dispatcher.BeginInvoke(Sub()
                                   ' The found documents are counted per kind for the summary page; a search error is shown.
                                   Remove_Espera_Circular_Pesquisa()
                                   Controlador.Carrega_Dados_Resumo()
                                   If e.Exception IsNot Nothing Then Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Icone:=Dialogo.Icones.Erro, Botao_Foco:=B_Buscar)
                               End Sub)

    End Sub

#Region "Metodos"
    ''' <summary>Searches the stored documents (every employee's: this screen has no employee filter), as the register's maintenance does.</summary>
    Private Sub B_Buscar_Click() Handles B_Buscar.Click
        Insere_Espera_Circular_Pesquisa()
        Controlador.Pesquisar()
    End Sub
    Private Sub B_Apagar_Automatico_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Automatico.Click
        ' Assigning the WithEvents field wires this dialog's Dialogo_Concluido, so the removal
        ' itself happens in the handler below, after the user answers.
        _Dialogo_Remover_Automatico = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "Deseja realmente remover o(s) documento(s) marcado(s)?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, , , Tamanhos_Dialogo_Modal.Medio, , B_Apagar_Automatico)
    End Sub

    Private Sub B_Alterar_Data_Click(sender As Object, e As RoutedEventArgs) Handles B_Alterar_Data.Click
        Dim Janela_Alterar_Data As New UC_Documento_Manutencao_Geral_Altera_Data
        Modulo_Animacoes.Exibir_Tela(Janela_Alterar_Data, Tela_Raiz, Tela_Em_Si)
    End Sub

    Private Sub _Dialogo_Remover_Automatico_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Remover_Automatico.Dialogo_Concluido
        ' Only an explicit "Não" cancels; any other selected button proceeds to deletion.
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub
        Try
            ' Errors from the controller are shown to the user and not rethrown, with focus
            ' returned to the removal button.
            Controlador.Apagar_Marcados_Automatico()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Icone:=Dialogo.Icones.Erro, Botao_Foco:=B_Apagar_Automatico)
        End Try
    End Sub
    ''' <summary>
    ''' Set by Insere_Espera_Circular_Pesquisa and cleared by Remove_Espera_Circular_Pesquisa; the
    ''' remove call hides whatever instance this field currently holds.
    ''' </summary>
    Dim _Espera_Circular_Pesquisa As Espera_Circular

    Public Sub Insere_Espera_Circular_Pesquisa()
        _Espera_Circular_Pesquisa = New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(_Espera_Circular_Pesquisa, Tela_Raiz, Tela_Em_Si)
    End Sub

    ''' <summary>
    ''' Callback is handed to the hide animation, letting a caller act once the indicator has faded
    ''' out.
    ''' </summary>
    Public Sub Remove_Espera_Circular_Pesquisa(Optional Callback As Animacoes.Opacidade_CallBack = Nothing)
        Modulo_Animacoes.Ocultar_Tela(_Espera_Circular_Pesquisa,,,,Callback)
        _Espera_Circular_Pesquisa = Nothing
    End Sub
#End Region

End Class
