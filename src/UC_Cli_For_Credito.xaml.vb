' Provides the credit-file actions for the record loaded in the parent screen's
' Controlador_Cli_For. One button pre-fills a new internal message about the record's credit file,
' another opens the credit-file report docked in the parent menu, and a checkbox forwards its
' state changes to the parent screen. Both button actions show a warning dialog instead of running
' while the database is offline.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Documents
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_Classes

Partial Public Class UC_Cli_For_Credito
    Inherits System.Windows.Controls.UserControl

#Region "Def Root"
    ''' <summary>
    ''' Parent screen that supplies the display hosts and the current record; every handler reads it
    ''' without a null check, so it must be set before any click.
    ''' </summary>
    Public Property Tela_Pai As S9_Telas.Tela_Cli_For
#End Region

    Private Sub Mensagem_Credito_Click(sender As Object, e As RoutedEventArgs) Handles Mensagem_Credito.Click
        If Ambiente.Banco_Dados.Base_OffLine = True Then
            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz,
                            Me.Tela_Pai.Tela_Em_Si,
                            "Atenção",
                            "Não é permitido acessar essa tela no modo offline.",
                            Nothing, Nothing, False,,
                            Tamanhos_Dialogo_Modal.P,
                            Nothing,
                            Me.Mensagem_Credito)
        Else
            Dim Tela As New S9_Telas.UC_Escritorio_Mensagem_Nova_Mensagem(New Classe_Mensagens)
            ' The record's code and name are embedded in the message text.
            Dim Texto As String = "O Cliente '" & Tela_Pai.Controlador_Cli_For.Linha.Codigo & " - " & Tela_Pai.Controlador_Cli_For.Linha.Nome & "' precisa ter sua ficha de crédito analisada."
            Tela.Mensagem.Texto = Texto
            Tela.Mensagem.Assunto = "Ficha aguardando análise."

            ' The same text is also stored as RTF: wrapped in a one-paragraph FlowDocument, saved
            ' to a memory stream as RTF, then decoded with the system default encoding and
            ' trimmed.
            Dim Mensagem = New FlowDocument()
            Mensagem.Blocks.Add(New Paragraph(New Run(Texto)))

            Dim XamlTextRange2 = New TextRange(Mensagem.ContentStart, Mensagem.ContentEnd)
            Dim MS2 As New IO.MemoryStream
            XamlTextRange2.Save(MS2, System.Windows.DataFormats.Rtf)
            Tela.Mensagem.Texto_RTF = System.Text.ASCIIEncoding.Default.GetString(MS2.ToArray).Trim

            Tela.Height = 500
            Tela.MinHeight = 500

            ' The save button is collapsed before the screen is shown.
            DirectCast(Tela.B_Gravar, FrameworkElement).Visibility = Windows.Visibility.Collapsed

            Modulo_Animacoes.Exibir_Tela(Tela, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si)
        End If
    End Sub

    Private Sub Imprime_Credito_Click(sender As Object, e As RoutedEventArgs) Handles Imprime_Credito.Click
        If Ambiente.Banco_Dados.Base_OffLine = True Then
            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz,
                            Me.Tela_Pai.Tela_Em_Si,
                            "Atenção",
                            "Não é permitido acessar essa tela no modo offline.",
                            Nothing, Nothing, False,,
                            Tamanhos_Dialogo_Modal.P,
                            Nothing,
                            Me.Imprime_Credito)
        Else
            Dim Relatorio As New S9_Telas.Tela_Rel_Cli_For_Credito
            ' This local Tela_Pai shadows the property: it is the nearest docking ancestor found
            ' by walking up the visual tree, while Me.Tela_Pai below still means the property.
            Dim Tela_Pai As JaltaRioControls.JaltaRioTela_Acoplavel = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of JaltaRioControls.JaltaRioTela_Acoplavel)(Me)
            Relatorio.Configurar(Tela_Pai.Menu_Pai, Tela_Pai.Menu_Pai.Localiza_Item_Por_Nome("SubMenu_Cad_Relatorios_CliFor_Cred_Cli"), "Relatório de Ficha de Crédito", False)
            ' The report is filtered by the current record's Ordem.
            Relatorio.Controlador.Detalhe_Cli_For.Valor_Salvar = Me.Tela_Pai.Controlador_Cli_For.Linha.Ordem
            Tela_Pai.Menu_Pai.Acoplar(Relatorio)
        End If
    End Sub

    ''' <summary>
    ''' Checking and unchecking only delegate to the parent screen, which does the actual work.
    ''' </summary>
    Private Sub Ficha_Analise_Checked(sender As Object, e As RoutedEventArgs) Handles Ficha_Analise.Checked
        Tela_Pai.Desce_Aguardando_Analise()
    End Sub

    Private Sub Ficha_Analise_Unchecked(sender As Object, e As RoutedEventArgs) Handles Ficha_Analise.Unchecked
        Tela_Pai.Sobe_Aguardando_Analise()
    End Sub

End Class
