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


    Private Async Sub Prosseguir()

    End Sub

#End Region 'Rotinas

#Region "Eventos"

    Private Sub B_Prosseguir_Click(sender As Object, e As RoutedEventArgs) Handles B_Prosseguir.Click
        Call Me.Prosseguir()
    End Sub

    Private Sub Tela_Verificacao_Logica_Banco_Dados_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Loaded can fire again when the screen is re-shown, so this flag keeps the first
        ' selection and the close handler from being applied twice.
        Static _initialized As Boolean = False
        If _initialized Then Exit Sub
        _initialized = True

        Me.Combo_Rotinas.SelectedIndex = 0

        Me.AddHandler(JaltaRioCabecalho.Antes_FecharEvent, New ControleTelaEventHandler(AddressOf Botoes_Cabecalho_Antes_Fechar))

    End Sub

    Private Sub Combo_Rotinas_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Combo_Rotinas.SelectionChanged

        ' Also runs when Loaded selects index 0, so the configuration starts with the first
        ' routine's function.
        Me.Controlador.Controlador_Configuracao.Funcao = Me.Controlador.Comando_Selecionado.Nome_Funcao

    End Sub
    Private Sub Botoes_Cabecalho_Antes_Fechar(sender As Object, e As ControleTelaEventArgs)

        ' Blocks closing the screen while a check is running.
        If Me._Executando Then e.Cancelar = True

    End Sub

#End Region 'Eventos

End Class
