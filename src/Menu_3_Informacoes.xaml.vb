' A docked information screen that shows news items, each with a download button. Closing, by
' button or Escape, finds the parent Window's Menu_Principal by reflection and sets its
' Exibindo_Informacoes to False. The download button opens the item's link, except when the
' Apenas_Corporate version is running, where a standard notice is shown instead. On load, the
' corporate expiry date, if any, becomes the tooltip of TB_Liberacao.
Imports S9_Ambiente.Ambiente
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Funcoes

Public Class Menu_3_Informacoes
    Inherits JaltaRioTela_Acoplavel
    Private _Processo_Atualizacao_Iniciado As Boolean = False
    Private ReadOnly Property Tela_Pai As Window
        Get
            ' Walks up the visual tree to the nearest Window. The close handler depends on this
            ' control being hosted in one.
            Return Arvore_Visual.Localiza_Visual_Parent(Of Window)(Me, Nothing)
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub
#Region "Botões"
    Private Sub PARTBotao_Fechar_Click() Handles PARTBotao_Fechar.Click
        ' Uses late-bound reflection by name, so the window type must expose a public
        ' Menu_Principal whose type has a settable Exibindo_Informacoes.
        Dim menu_principal As Object = Tela_Pai.GetType.GetProperty("Menu_Principal").GetValue(Tela_Pai)
        menu_principal.GetType.GetProperty("Exibindo_Informacoes").SetValue(menu_principal, False)
    End Sub
    Private Sub Button_Baixar_Atualizacao_Click(sender As Object, e As RoutedEventArgs)

        If Sistema.Instancia.Versao_ACP_Rodando = Versao_Shop.Apenas_Corporate Then
            Dialogo.Exibir(Tela_Raiz,
                           Tela_Em_Si,
                           "Atenção",
                           Sistema.Mensagem_Padrao_Para_Corporate)
        Else
            ' The clicked button's DataContext is taken as the Noticia item the button belongs to.
            Dim Noticia As S9_Classe_Dados.Noticia = sender.DataContext
            ' A missing, empty or whitespace link does nothing.
            If Not String.IsNullOrWhiteSpace(Noticia.Link) Then
                Process.Start(Noticia.Link)
            End If
        End If
    End Sub
#End Region
    Private Sub Menu_3_Informacoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            e.Handled = True
            PARTBotao_Fechar_Click()
        End If
    End Sub
    Private Sub Menu_3_Informacoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If Sistema.Instancia.Data_Validade_Corporate IsNot Nothing Then
            ' The tooltip shows the date in dd/MM/yyyy form.
            TB_Liberacao.ToolTip = "Validade: " & Sistema.Instancia.Data_Validade_Corporate.Value.ToString("dd/MM/yyyy")
        End If
    End Sub
End Class
