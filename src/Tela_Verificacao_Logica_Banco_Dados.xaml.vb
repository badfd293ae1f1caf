' Lets the user pick a database consistency check and an optional date range, runs that check on a
' background task, and docks a screen with its results into the parent menu. The controller object
' is the screen's DataContext and holds the selected command. The combo handler copies that
' command's function name into the controller's configuration. A running flag stops a second run
' from starting and cancels header close requests while a check runs.
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Variaveis
Imports S9_Telas.S4
Imports S9_Ambiente
Imports S9_Classe_Dados


Imports Microsoft.Win32

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Threading.Tasks

Imports Xceed.Wpf.DataGrid

Imports JaltaRioControls

Public Class Tela_Verificacao_Logica_Banco_Dados

#Region "Atributos"

    Private _Executando As Boolean = False
    Public Property Controlador As Classe_Verificacao_Logica_Banco_Dados

#End Region 'Atributos

#Region "Construtor"

    Sub New()
        InitializeComponent()

        Me.Controlador = New Classe_Verificacao_Logica_Banco_Dados

        Me.DataContext = Me.Controlador

    End Sub

#End Region 'Construtor

#Region "Rotinas"


    ''' <summary>
    ''' Runs the check chosen over the period typed (either date may be left blank) and shows what it found in its own
    ''' screen. The screen cannot be closed meanwhile.
    ''' </summary>
    Private Async Sub Prosseguir()

        ' Ignores clicks while a check is running or when no command is selected, so a second
        ' click cannot start a parallel query.
        If Me._Executando OrElse Me.Controlador.Comando_Selecionado Is Nothing Then Exit Sub

        ' The dates are read on the UI thread before Task.Run, because the worker cannot touch the
        ' pickers; a blank picker gives Nothing.
        Dim Data_Inicial As Date? = Me.Dt_Inicial.SelectedDate
        Dim Data_Final As Date? = Me.Dt_Final.SelectedDate

        Me._Executando = True
        Dim Espera As New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(Espera, Tela_Raiz, Tela_Em_Si)

        Try
            ' Only "Sequencias_Efetivadas_Sem_Financeiro" is handled; any other function name
            ' falls through, and the spinner just closes.
            Select Case Me.Controlador.Comando_Selecionado.Nome_Funcao
                Case "Sequencias_Efetivadas_Sem_Financeiro"
                    Dim Lista = Await Task.Run(Function() Classe_Verificacao_Logica_Banco_Dados_Erros_Existentes.Listar_Sequencias_Efetivadas_Sem_Financeiro(Data_Inicial, Data_Final))
                    Dim Tela As New Tela_Exibir_Sequencias_Efetivadas_Sem_Financeiro(Lista)
                    Tela.Configurar(Me.Menu_Pai, Me.Item_Anterior, "Sequências Efetivadas sem Financeiro", False)
                    Me.Menu_Pai.Acoplar(Tela)
            End Select
        Catch ex As Exception
            ' A failure in the query or in setting up the result screen is shown as a dialog, with
            ' focus returned to the proceed button.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Botao_Focado:=B_Prosseguir)
        Finally
            ' Finally runs on success and on failure, so the spinner is hidden and the flag
            ' cleared either way.
            Modulo_Animacoes.Ocultar_Tela(Espera, 200)
            Me._Executando = False
        End Try

    End Sub

#End Region 'Rotinas

#Region "Eventos"

    Private Sub B_Prosseguir_Click(sender As Object, e As RoutedEventArgs) Handles B_Prosseguir.Click
        Call Me.Prosseguir()
    End Sub

    Private Sub Tela_Verificacao_Logica_Banco_Dados_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Loaded can fire again when the screen re-enters the visual tree; the static guard keeps
        ' the close handler from being added twice.
        Static _initialized As Boolean = False
        If _initialized Then Exit Sub
        _initialized = True

        Me.Combo_Rotinas.SelectedIndex = 0

        Me.AddHandler(JaltaRioCabecalho.Antes_FecharEvent, New ControleTelaEventHandler(AddressOf Botoes_Cabecalho_Antes_Fechar))

    End Sub

    Private Sub Combo_Rotinas_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Combo_Rotinas.SelectionChanged

        ' Also runs when Loaded sets index 0, so the configuration starts in step with the first
        ' command.
        Me.Controlador.Controlador_Configuracao.Funcao = Me.Controlador.Comando_Selecionado.Nome_Funcao

    End Sub
    Private Sub Botoes_Cabecalho_Antes_Fechar(sender As Object, e As ControleTelaEventArgs)

        ' Keeps the screen open until the running check's Finally clears the flag.
        If Me._Executando Then e.Cancelar = True

    End Sub

#End Region 'Eventos

End Class
