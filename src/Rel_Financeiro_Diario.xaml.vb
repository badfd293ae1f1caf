' Runs a daily financial report from a dockable WPF screen whose bound controller holds the
' filters. Print, or Ctrl+P, shows a circular wait screen and calls the controller's search.
' Validation exceptions are caught to mark the bad field, pick a focus target and show a dialog. A
' successful search ends when the controller raises Terminou_Pesquisar, which hides the same wait
' screen and opens the report. Because of this, _Tela_Espera must be set by the click before that
' event fires.
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Ambiente
Imports System.Windows.Media

Public Class Rel_Financeiro_Diario
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Atributos"

    Private WithEvents _Controlador As Classe_Financeiro_Diario_Relatorio
    Private _Tela_Espera As Espera_Circular

#End Region

#Region "Construtor"

    Public Sub New()
        Me.InitializeComponent()
        _Controlador = New Classe_Financeiro_Diario_Relatorio
        ' The controller is the DataContext, so the XAML bindings read and write its properties.
        DataContext = _Controlador
    End Sub

#End Region

#Region "Eventos"

#Region "Tela"

    Private Sub BtnImprimir_Loaded(sender As Object, e As RoutedEventArgs) Handles BtnImprimir.Loaded
        ' A Static local keeps its value across calls on this instance. If Loaded fires again, the
        ' initial focus on the branch search is not repeated.
        Static Ja_Focou As Boolean = False
        If Ja_Focou Then
            Return
        End If
        Ja_Focou = True
        Busca_Filial.Focus()
    End Sub

    Private _Ajuda_Tipo_Relatorio As Ajuda_Tipo_Relatorio_Diario
    Private Sub B_Ajuda_Tipo_Relatorio_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Tipo_Relatorio.MouseUp
        ' The help of the report kind field; a new popup opens only when none exists or the last one was closed.
        If _Ajuda_Tipo_Relatorio Is Nothing OrElse _Ajuda_Tipo_Relatorio.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _Ajuda_Tipo_Relatorio = New Ajuda_Tipo_Relatorio_Diario
            _Ajuda_Tipo_Relatorio.Mostrar(Me, B_Ajuda_Tipo_Relatorio, Nothing)
        End If
    End Sub

    Private Sub B_Ajuda_Relatorio_Financeiro_Diario_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Relatorio_Financeiro_Diario.MouseUp
        ' The popup stays in a Static local, so clicks while it is open reuse it instead of
        ' stacking new ones.
        Static Tela_Ajuda As Ajuda_Relatorio_Financeiro_Diario
        If Tela_Ajuda Is Nothing OrElse _
            (Tela_Ajuda IsNot Nothing AndAlso Tela_Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechada) Then
            Tela_Ajuda = New Ajuda_Relatorio_Financeiro_Diario
            Tela_Ajuda.Mostrar(Me, B_Ajuda_Relatorio_Financeiro_Diario, Nothing)
        End If
    End Sub

    '- Pesquisar
    Private Sub Busca_Filial_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Filial.Clicou_Lupa
        ' The branch lookup runs through the controller's Detalhe_Filial and receives Busca_Filial
        ' and Data_Inicial among its arguments.
        _Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Data_Inicial, Nothing, "", Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Busca_Filial, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub BtnImprimir_Click() Handles BtnImprimir.Click

        ' Clears error marks left by a previous attempt, so only the fields failing this run are
        ' shown.
        Funcoes.Limpa_Mensagens_Erro(Me)

        ' The default focus target after a dialog is this button. The catches below replace it
        ' only for the field names they recognise.
        Dim Botao_Focar As Object = BtnImprimir

        '' ***Espera***
        _Tela_Espera = New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(_Tela_Espera, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        ' On success the wait screen is not hidden here. _Controlador_Terminou_Pesquisar hides it.
        Try
            _Controlador.Pesquisar_Financeiro_Diario()
        Catch ex As Validacao.Campo_Obrigatorio_Branco
            ' Field names are matched as literal strings. Any other name marks nothing and leaves
            ' focus on the print button.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    Botao_Focar = Data_Inicial
                    Data_Inicial.Mensagem_Erro = ex.Message
                Case "Data Final"
                    Botao_Focar = Data_Finial
                    Data_Finial.Mensagem_Erro = ex.Message
            End Select

            ' Each catch hides the wait screen and hands the warning dialog to Ocultar_Tela as its
            ' action, with Botao_Focar as the control to focus.
            Modulo_Animacoes.Ocultar_Tela(
                _Tela_Espera, 300, 0, True,
                Sub() Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Botao_Focar, Nothing, "", TextAlignment.Center, False, True, False),
                False, Nothing)
        Catch ex As Validacao.Campo_Incorreto
            Select Case ex.Nome_Campo
                Case "Filial Acesso"
                    Botao_Focar = Busca_Filial
                    Busca_Filial.Mensagem_Erro = ex.Message
                Case "Limite"
                    Botao_Focar = CB_Vendas_Diario
            End Select

            Modulo_Animacoes.Ocultar_Tela(
                _Tela_Espera, 300, 0, True,
                Sub() Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Botao_Focar, Nothing, "", TextAlignment.Center, False, True, False),
                False, Nothing)
        Catch ex As Exception
            ' Any other failure gets an "Erro" dialog and keeps focus on the print button.
            Modulo_Animacoes.Ocultar_Tela(
                _Tela_Espera, 300, 0, True,
                Sub() Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Botao_Focar, Nothing, "", TextAlignment.Center, False, True, False),
                False, Nothing)
        End Try

    End Sub

    Private Sub lblContador_TextChanged(sender As Object, newValue As String) Handles lblContador.TextChanged

        ' Colours both labels dark red once Contador exceeds Limite, otherwise blue. With Limite
        ' 100, a count of 101 turns red and a count of 100 stays blue.
        If _Controlador.Contador > _Controlador.Limite Then
            lblValores.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#FF742323"))
            lblContador.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#FF742323"))
        Else
            lblValores.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#FF004D93"))
            lblContador.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#FF004D93"))
        End If

    End Sub

#End Region

#Region "Controlador"

    Private Sub _Controlador_Terminou_Pesquisar() Handles _Controlador.Terminou_Pesquisar
        Try
            ' The wait screen from the last click is hidden with the controller's Abrir_Relatorio
            ' as the action.
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, 300, 0, True, Sub() _Controlador.Abrir_Relatorio(), False, Nothing)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, BtnImprimir, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

#End Region

#Region "Teclas"

#Region "Tela"

    Private Sub Rel_Financeiro_Diario_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front, and each branch that does not use it resets Handled
        ' so the key passes on. A plain P is passed on, while Ctrl+P prints only when the button
        ' is enabled.
        e.Handled = True
        Select Case e.Key
            Case Key.P
                If (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control Then
                    If BtnImprimir.IsEnabled Then
                        BtnImprimir_Click()
                    End If
                Else
                    e.Handled = False
                End If

            Case Key.Escape
                ' Escape closes the screen through its header.
                Cabecalho.Fechar()

            Case Else
                e.Handled = False

        End Select
    End Sub

#End Region

#End Region

#End Region

End Class
