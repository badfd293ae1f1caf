' A WPF user control whose event handlers pass field input to a parent screen and its Controlador
' for record loading, duplicate checks and lookups. Setting Tela_Pai also copies the parent's
' Controlador into this control's Controlador, so it must be set before any handler runs. Leaving
' the Codigo box with a valid positive number loads that record through Tela_Pai.Editar. Leaving
' Nome on a new record warns about a clashing name.
Imports System.ComponentModel
Imports System.Data.Linq.SqlClient
Imports System.Diagnostics.Eventing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports GrapeCity.ActiveReports.Export.Pdf.Section
Imports GrapeCity.ActiveReports.Rendering.Tokens
Imports GrapeCity.ActiveReports.Rendering.Tokens.TokenString
Imports JaltaRio_Boletos
Imports JaltaRio_Boletos.calculo
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Email
Imports S9_Funcoes
Imports S9_Recursos
Imports S9_Sync_Classes

Public Class UC_Caixas_Geral
    Public Property Controlador As Classe_Caixas

    Private _Tela_Pai As Tela_Caixas
    Public Property Tela_Pai As Tela_Caixas
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_Caixas)
            _Tela_Pai = value
            ' Handlers use both Tela_Pai.Controlador and Controlador; this assignment makes them
            ' the same object.
            _Controlador = _Tela_Pai.Controlador
        End Set
    End Property

    Private _Espera_Localiza_Fornecedor As Espera_Cinza

    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()


        If Sistema.Instancia.Versao_ACP_Rodando = S9_Ambiente.Ambiente.Versao_Shop.Confec_Shop Then

        End If

    End Sub

    Public Sub Codigo_Clicou_Proximo_Codigo(sender As Object, e As RoutedEventArgs) Handles Codigo.Clicou_Proximo_Codigo
        Tela_Pai.Proximo_Codigo()

    End Sub

    ''' <summary>
    ''' Loading is skipped in navigation mode, when the box is disabled, or when the text is not a
    ''' number of at least 1, so "0" or "abc" does nothing.
    ''' </summary>
    Private Sub Codigo_LostFocus(sender As Object, e As RoutedEventArgs) Handles Codigo.LostFocus
        If Tela_Pai.Controlador.Situacao_Linha = JaltaRio_Classe_Dados.Situacao_Linha.Navegacao Then
            Return
        End If

        If Codigo.IsEnabled = False Then
            Exit Sub
        End If

        If Not IsNumeric(Codigo.Text) Or Val(Codigo.Text) < 1 Then
            Exit Sub
        End If


        ' If focus moved to a button, leaving for New or Back does not load a record, and Gravar
        ' skips loading only when Busca_Codigo_Repetido returns an empty string.
        If TypeOf Keyboard.FocusedElement Is Button Then
            If Keyboard.FocusedElement.Equals(Tela_Pai.B_Novo) Then
                Exit Sub
            End If

            'Se apertou em Gravar e ja gravou no evento click do botão
            If Keyboard.FocusedElement.Equals(Tela_Pai.B_Gravar) Then
                If Controlador.Busca_Codigo_Repetido(CInt(Codigo.Text)) = "" Then
                    Exit Sub
                End If
            End If

            If Keyboard.FocusedElement.Equals(Tela_Pai.B_Voltar) Then
                Exit Sub
            End If

        End If

        ' The typed code is passed as both the first and third argument.
        Tela_Pai.Editar(CInt(Codigo.Text), True, CInt(Codigo.Text), False)
    End Sub

    Private Sub Inativa_Checked_Unchecked(sender As Object, e As RoutedEventArgs) Handles Inativo.Checked, Inativo.Unchecked
        Tela_Pai.Sobe_Desce_Inativo(Inativo.IsChecked)
    End Sub

    Private Sub Codigo_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Codigo.PreviewKeyDown
        ' Space is rejected at the key level. Other typed text is dropped whenever
        ' Verifica_Tecla_Integer returns an empty string for it.
        If e.Key = Key.Space Then e.Handled = True
    End Sub

    Private Sub Codigo_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Codigo.PreviewTextInput
        If Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then e.Handled = True
    End Sub

    Private Sub Nome_LostFocus(sender As Object, e As RoutedEventArgs) Handles Nome.LostFocus
        ' Only new records (Ordem 0) are checked. Busca_Nome_Repetido returns 0 when the name is
        ' free; otherwise it returns a code such as 15, which is shown in the warning.
        If Tela_Pai.Controlador.Linha.Ordem <> 0 Then Exit Sub

        Dim Codigo_Repetido = Tela_Pai.Controlador.Busca_Nome_Repetido(Nome.Text)

        If Codigo_Repetido = 0 Then
            Nome.Mensagem_Atencao = ""
        Else
            Nome.Mensagem_Atencao = "O nome digitado já está em uso pelo código " & Codigo_Repetido & "."

        End If
    End Sub

    Private Sub Busca_Caixa_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Caixa.Clicou_Lupa
        ' The lookup excludes the current record's own code. It lists only rows of the current
        ' branch's Ordem that have a positive Ordem and a positive Codigo.
        Tela_Pai.Controlador.Detalhe_Caixa_Fechamento.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Caixas - Busca", Busca_Caixa_Nome, , Busca_Caixa.Text, , Function(C) C.Codigo <> Controlador.Linha.Codigo And C.Ordem_Filial = CType(Filial_Atual.Instancia, S9_Classe_Dados.Filiais).Ordem And C.Ordem > 0 And C.Codigo > 0)

    End Sub

    Private Sub B_Ajuda_Fechamento_Automatico_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Fechamento_Automatico.MouseUp
        ' The static variable keeps one popup across clicks, and a new one is built only when none
        ' exists or the last one is closed.
        Static Def As Ajuda_Fechamento_Caixa
        If Def Is Nothing OrElse Def.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Def = New Ajuda_Fechamento_Caixa
            Def.Mostrar(Me, B_Ajuda_Fechamento_Automatico)
        End If
    End Sub

End Class
