' Code-behind for the boleto settings section of the bank accounts screen, covering input
' filtering, a branch search and a set of help popups. The parent screen is found once through the
' visual tree and then kept; the branch search goes through that parent's controller. Each help
' button holds its own popup in a Static local, so a click opens a new popup only when none exists
' yet or the previous one was closed.
Imports S9_Utilitarios_Dados
Imports Xceed.Wpf.DataGrid.Export
Imports S9_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente.Ambiente
Imports System.Windows.Media.Animation
Imports System.Windows
Imports JaltaRioControls
Imports S9_Utilitarios
Imports S9_Funcoes.Funcoes
#Region "Documentação"
'************************************************************************
'
' Arquivo:              UC_Contas_Bancarias_Boleto
'
' Versão:               1.0.0
'
' Descrição:            Tela de Contas Bancarias Boleto
'
'************************************************************************
#End Region

Public Class UC_Contas_Bancarias_Boleto

#Region "Atributos Principais"
    Public ReadOnly Property Tela_Pai() As S9_Telas.Tela_Contas_Bancarias
        Get
            ' A Static local is initialised only on first access, per control instance, so the
            ' visual-tree walk runs once and every later call returns the same stored result.
            Static _tela_pai As S9_Telas.Tela_Contas_Bancarias = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Contas_Bancarias)(Me, Nothing)
            Return _tela_pai
        End Get
    End Property

    Private Sub B_Ajuda_Informacoes_Boleto_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Informacoes_Boleto.MouseUp
        Static ppAjuda_Informacoes_Boleto As Ajuda_Informacoes_Boleto_Contas_Bancarias
        ' Clicking again while the popup is still open does nothing, which avoids stacking
        ' duplicate popups over the same button.
        If ppAjuda_Informacoes_Boleto Is Nothing OrElse ppAjuda_Informacoes_Boleto.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            ppAjuda_Informacoes_Boleto = New Ajuda_Informacoes_Boleto_Contas_Bancarias
            ppAjuda_Informacoes_Boleto.Mostrar(Me, Me.B_Ajuda_Informacoes_Boleto)
        End If
    End Sub

#End Region

#Region "Nosso Numero Boleto"
    Private Sub Nosso_Numero_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Nosso_Numero.PreviewKeyDown
        ' A WPF TextBox does not pass the space key through PreviewTextInput, so the digit filter
        ' below never sees it and it has to be blocked here.
        If e.Key = Input.Key.Space Then
            e.Handled = True
        End If
    End Sub

    Private Sub Permitir_Apenas_Itens(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles Nosso_Numero.PreviewTextInput, Extra.PreviewTextInput, Codigo_Beneficiario.PreviewTextInput
        ' Verifica_Tecla_Integer is called with the typed text and False; an empty result marks
        ' the input as rejected, and setting Handled stops it from reaching the box. The same
        ' filter serves Nosso_Numero, Extra and Codigo_Beneficiario.
        If Verifica_Tecla_Integer(e.Text, False) = "" Then
            e.Handled = True
            Exit Sub
        End If

    End Sub

    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Filial_Busca.Clicou_Lupa
        ' Two-slot array (0 to 1) holding the labels "Nome" and "Código", handed to the search
        ' dialog as its combo options.
        Dim _combos(1) As String
        _combos(0) = "Nome"
        _combos(1) = "Código"
        ' Filial_Busca's current text is passed as the starting search, and Filial_Busca is passed
        ' again further on, next to a Thickness of 200 left and right and 70 top and bottom.
        Tela_Pai.Controlador.Detalhe_Filial_Boleto.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Filial_Busca, , Filial_Busca.Text,,,, "", _combos,,New Thickness(200, 70, 200, 70), Filial_Busca, False, False, Nothing, Nothing, 0, True, True, True, "")

    End Sub
#End Region

#Region "Combos"
    Private Sub JaltaRioCheckBox_Checked(sender As Object, e As System.Windows.RoutedEventArgs)
    End Sub

    Private Sub B_Ajuda_Configuracao_Conta_Bancaria_Configuracoes_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Configuracao_Conta_Bancaria_Configuracoes.MouseUp
        Static ppAjuda_Informacoes_Boleto_Configuracoes As Ajuda_Informacoes_Boleto_Contas_Bancarias_Configuracoes
        ' Uses the same open-once rule as the other help buttons, with a separate Static variable
        ' so each popup is tracked independently.
        If ppAjuda_Informacoes_Boleto_Configuracoes Is Nothing OrElse ppAjuda_Informacoes_Boleto_Configuracoes.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            ppAjuda_Informacoes_Boleto_Configuracoes = New Ajuda_Informacoes_Boleto_Contas_Bancarias_Configuracoes
            ppAjuda_Informacoes_Boleto_Configuracoes.Mostrar(Me, Me.B_Ajuda_Configuracao_Conta_Bancaria_Configuracoes)
        End If
    End Sub

    Private Sub B_Busca_CIP_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Busca_CIP.MouseUp
        Static ppAjuda_Informacoes_Boleto_CIP As Ajuda_Informacoes_Boleto_Contas_Bancarias_CIP
        If ppAjuda_Informacoes_Boleto_CIP Is Nothing OrElse ppAjuda_Informacoes_Boleto_CIP.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            ppAjuda_Informacoes_Boleto_CIP = New Ajuda_Informacoes_Boleto_Contas_Bancarias_CIP
            ppAjuda_Informacoes_Boleto_CIP.Mostrar(Me, Me.B_Busca_CIP)
        End If
    End Sub

    Private Sub B_Ajuda_Filial_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Filial.MouseUp
        Static ppAjuda_Informacoes_Boleto_Filial As Ajuda_Informacoes_Boleto_Contas_Bancarias_Filial
        If ppAjuda_Informacoes_Boleto_Filial Is Nothing OrElse ppAjuda_Informacoes_Boleto_Filial.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            ppAjuda_Informacoes_Boleto_Filial = New Ajuda_Informacoes_Boleto_Contas_Bancarias_Filial
            ppAjuda_Informacoes_Boleto_Filial.Mostrar(Me, Me.B_Ajuda_Filial)
        End If
    End Sub
#End Region

End Class
