' Drives the promissory-note settings panel. The test button splits the configured note text at
' carriage returns and prints the lines as a managerial report on the fiscal printer. The reset
' button restores the default text, and the help icon opens a popup. Every action reads or writes
' the settings through the enclosing Tela_Saidas_Configuracoes, which is found by walking up the
' visual tree on first use.
Imports System.Windows
Imports System.Windows.Input

Public Class UC_Saidas_Configuracoes_Fiscal_Promissoria

    Private _Tela_Pai As Tela_Saidas_Configuracoes
    Public ReadOnly Property Tela_Pai As Tela_Saidas_Configuracoes
        Get
            ' The lookup is cached once it succeeds; a Nothing result is looked up again on the
            ' next access.
            If _Tela_Pai Is Nothing Then _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Saidas_Configuracoes)(Me, Nothing)
            Return _Tela_Pai
        End Get
    End Property

    Private Sub B_Teste_Click(sender As Object, e As RoutedEventArgs) Handles B_Teste.Click

        Try
            Dim linhas = Tela_Pai.Configuracao.IMPRIMIR_NOTA_PROMISSORIA_TEXTO.Split(ControlChars.Cr)
            CType(S9_Classes.Impressora_Fiscal.Instancia, S9_Classes.Impressora_Fiscal).Imprime_Gerencial(S9_Ambiente.Ambiente.Fiscal.Gerencial.Indice_Geral, linhas)
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message)
        End Try

    End Sub

    Private Sub B_Padrao_Click(sender As Object, e As RoutedEventArgs) Handles B_Padrao.Click
        Tela_Pai.Configuracao.IMPRIMIR_NOTA_PROMISSORIA_TEXTO = Tela_Pai.Configuracao.TEXTO_PADRAO_PROMISSORIA
    End Sub

    Private Sub B_Ajuda_Nota_Promissoria_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Nota_Promissoria.MouseUp
        ' Não seleciona a linha
        e.Handled = True

        ' A new popup is created only when none is open, so repeated clicks never stack popups.
        If Popup_Ajuda Is Nothing OrElse Popup_Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then

            Popup_Ajuda = New Ajuda_Nota_Promissoria
            Popup_Ajuda.Mostrar(Me, B_Ajuda_Nota_Promissoria)

        End If

    End Sub


    Private Popup_Ajuda As Ajuda_Nota_Promissoria
End Class
