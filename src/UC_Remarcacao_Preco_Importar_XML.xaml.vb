' A WPF user control that lets the user pick an XML price file, checks it and restores the chosen
' products' prices through a Classe_Remarcacao_Preco_Importar_XML controller. Picking a file sets
' the controller's path and starts loading and validation under a circular wait indicator; the
' controller's Arquivo_Validado event then shows either the product grid or the error grid. Saving
' needs at least one product marked Remarcar and a confirmation; Terminou_Gravar then reports
' success and hides the control. The wait indicator is shared state: each Insere_Espera_Circular
' call must be matched by a Remove_Espera_Circular call in an event handler or dialog callback.
#Region " Imports "

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Excecao.Excecoes

#End Region

Public Class UC_Remarcacao_Preco_Importar_XML

#Region " Variáveis "

    ''' <summary>
    ''' WithEvents ties the controller's Arquivo_Validado and Terminou_Gravar events to the handlers
    ''' below once an instance is assigned here.
    ''' </summary>
    Private WithEvents _Controlador_Importacao As Classe_Remarcacao_Preco_Importar_XML
    Public ReadOnly Property Controlador_Importacao As Classe_Remarcacao_Preco_Importar_XML
        Get
            ' Created lazily on first access, so any code that reads the property, including
            ' bindings, gets the same single instance.
            If IsNothing(_Controlador_Importacao) Then _Controlador_Importacao = New Classe_Remarcacao_Preco_Importar_XML
            Return _Controlador_Importacao
        End Get
    End Property

    ''' <summary>
    ''' Read only after a successful save, to move focus back into the parent search screen. It must
    ''' be set before then.
    ''' </summary>
    Public Property Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Remarcacao_Precos, Remarcacao_Precos, Classe_Remarcacao_Preco, Tela_Remarcacao_Preco)
    Private _Espera_Circular_Importar As Espera_Circular
    ''' <summary>
    ''' Kept as a WithEvents field so the confirmation's Dialogo_Concluido event reaches
    ''' _Dialogo_Gravar_Dialogo_Concluido.
    ''' </summary>
    Private WithEvents _Dialogo_Gravar As Dialogo

#End Region

#Region " Construtores e Destrutores "

    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a InitializeComponent().
        Me.DataContext = Me

    End Sub

#End Region

#Region " Procedimentos "

    Private Sub B_Alterar_Caminho_Click(sender As Object, e As RoutedEventArgs) Handles B_Alterar_Caminho.Click

        Dim Dialogo_Abrir_Arquivo As New Forms.OpenFileDialog With {
            .Multiselect = False,
            .Filter = "Documento XML (.xml)|*.xml",
            .InitialDirectory = Controlador_Importacao.Controlador_Configuracoes.CAMINHO_ARQUIVO_XML
        }

        ' The file is processed only when the dialog was not cancelled and a file name came back.
        If Dialogo_Abrir_Arquivo.ShowDialog <> Forms.DialogResult.Cancel AndAlso Dialogo_Abrir_Arquivo.FileName <> String.Empty Then

            _Controlador_Importacao.Caminho_Arquivo = Dialogo_Abrir_Arquivo.FileName
            Caminho_Arquivo_Importar.Mensagem_Erro = String.Empty

            ' The path is set on the controller rather than through the text box, so the binding
            ' target is refreshed by hand to show it.
            Caminho_Arquivo_Importar.GetBindingExpression(TextBox.TextProperty).UpdateTarget()

            Importar_XML()

        End If

    End Sub

    Private Sub B_Gravar_Importacao_Click() Handles B_Gravar_Importacao.Click

        ' The export date in the confirmation is only worth asking about when something will
        ' change, so an empty selection stops here with a warning.
        If (From P In Controlador_Importacao.Lista_Produtos
            Where P.Remarcar).Count = 0 Then

            S9_Funcoes.Dialogo.Exibir(Tela_Raiz_Importar_XML,
                                      Tela_Em_Si_Importar_XML,
                                      "Atenção",
                                      "Não foi marcado nenhum produto para ser alterado.",
                                      Nothing,
                                      Nothing,
                                      False,
                                      "",
                                      Tamanhos_Dialogo_Modal.Media,
                                      Nothing,
                                      B_Voltar,
                                      Nothing,
                                      "",
                                      TextAlignment.Center,
                                      False,
                                      True,
                                      False)

            Return

        End If

        _Dialogo_Gravar = New Dialogo(Tela_Raiz_Importar_XML,
                                      Tela_Em_Si_Importar_XML,
                                      "Atenção",
                                      "O preço dos produtos selecionados serão alterados para o preço que eles tinham em " & Controlador_Importacao.Data_Exportacao_XML.Value.ToShortDateString & ". Deseja realmente continuar?",
                                      {"Sim", "Não"},
                                      {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                      False,
                                      "Não",
                                      Tamanhos_Dialogo_Modal.Media,
                                      Nothing,
                                      B_Voltar,
                                      False,
                                      "",
                                      True,
                                      False)

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' Rows count as unsaved work only when the grid has items and the import produced no
        ' errors. An import with errors can be left without asking.
        If DataGrid_Importar.Items.Count > 0 And Controlador_Importacao.Lista_Erros_Importacao.Count = 0 Then

            If Dialogo_Modal.Mostrar("Atenção",
                                     "Existem alterações não gravadas. Deseja sair assim mesmo?",
                                     B_Voltar,
                                     {"Sim", "Não"},
                                     {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                     False,
                                     "Não",
                                     Tamanhos_Dialogo_Modal.Media) = "Não" Then

                Return

            End If

        End If

        ' Clears the controller's data and refreshes the path box, which does not update itself
        ' because it is bound through the controller.
        Controlador_Importacao.Limpar_Dados()
        Caminho_Arquivo_Importar.GetBindingExpression(TextBox.TextProperty).UpdateTarget()

    End Sub

    Private Sub _Dialogo_Gravar_Dialogo_Concluido(ByVal Dialogo As Dialogo, ByVal e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Gravar.Dialogo_Concluido

        ' Any answer other than "Não" goes on to save.
        If Dialogo.Botao_Selecionado = "Não" Then Return

        Gravar_Importacao()

    End Sub

    Private Sub B_Ajuda_Remarcacao_Preco_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Remarcacao_Preco.MouseDown

        ' Static keeps the last help popup between clicks, so a click while it is still open is
        ' ignored instead of opening a second one.
        Static Ajuda As Ajuda_Importar_Xml_Preco_Remarcacao

        If Not Ajuda Is Nothing AndAlso Not Ajuda.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Return
        End If

        Ajuda = New Ajuda_Importar_Xml_Preco_Remarcacao
        Call Ajuda.Mostrar(Me, B_Ajuda_Remarcacao_Preco, Nothing)

    End Sub

    Private Sub _Controlador_Importacao_Terminou_Gravar() Handles _Controlador_Importacao.Terminou_Gravar

        Remove_Espera_Circular()

        Dim dialogo As New Dialogo(Tela_Raiz_Importar_XML,
                                   Tela_Em_Si_Importar_XML,
                                   "Atenção",
                                   "Importação de preços realizada com sucesso.",
                                   Nothing,
                                   Nothing,
                                   False,
                                   "",
                                   Tamanhos_Dialogo_Modal.Media,
                                   Nothing,
                                   Nothing,
                                   False,
                                   "",
                                   True,
                                   False)

        ' The success dialog's completion hides this control and then moves focus forward inside
        ' Tela_Pai.
        AddHandler dialogo.Dialogo_Concluido, Sub(d, args)

                                                  Ocultar_Tela(Me, 200, 0, True, Sub() Tela_Pai.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), False, Nothing)

                                              End Sub

    End Sub

    Private Sub _Controlador_Importacao_Arquivo_Validado(Ocorreu_Erros As Boolean) Handles _Controlador_Importacao.Arquivo_Validado

        If Ocorreu_Erros Then

            Visibilidade.SetVisibilidade_Atual(Grid_Erros_Importacao, Visibility.Visible)
            Visibilidade.SetVisibilidade_Atual(Grid_Produtos, Visibility.Collapsed)

        Else

            Visibilidade.SetVisibilidade_Atual(Grid_Produtos, Visibility.Visible)
            Visibilidade.SetVisibilidade_Atual(Grid_Erros_Importacao, Visibility.Collapsed)

        End If

        ' The wait indicator shown in Importar_XML is removed only here on the success path, and
        ' focus then goes to the save button.
        Remove_Espera_Circular(Sub() B_Gravar_Importacao.Focus())

    End Sub

    Private Sub UC_Remarcacao_Preco_Importar_XML_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front and reset only in Case Else, so F2, Escape and F11 never reach
        ' parent elements. F11 is swallowed with no action.
        e.Handled = True

        Select Case e.Key

            Case Key.F2

                ' The IsEnabled check keeps the F2 shortcut from saving while the save button is
                ' disabled.
                If B_Gravar_Importacao.IsEnabled Then B_Gravar_Importacao_Click()

            Case Key.Escape

                B_Voltar_Click()

            Case Key.F11

                Exit Select

            Case Else

                e.Handled = False

        End Select

    End Sub

#Region " Funções Auxiliares "

    Private Sub Insere_Espera_Circular()

        ' A new indicator replaces the field on each call, so Remove_Espera_Circular always hides
        ' the most recently inserted one.
        _Espera_Circular_Importar = New Espera_Circular With {.Focusable = False,
                                                              .IsTabStop = False}

        Exibir_Tela(_Espera_Circular_Importar, Tela_Raiz_Importar_XML, Tela_Em_Si_Importar_XML, False, 200, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    ''' <summary>
    ''' The optional callback runs after the indicator is hidden, which lets callers move focus only
    ''' once the overlay is gone.
    ''' </summary>
    Private Sub Remove_Espera_Circular(Optional Callback_Retorno As Animacoes.Opacidade_CallBack = Nothing)

        Ocultar_Tela(_Espera_Circular_Importar, 200, 0, True, Callback_Retorno, False, Nothing)

    End Sub

    Private Sub Importar_XML()

        Dim Mensagem_Retorno As String = String.Empty
        ' Focus goes back to the browse button after an error unless a specific field is blamed
        ' below.
        Dim Retorno As UIElement = B_Alterar_Caminho

        Try

            Controlador_Importacao.Carregar_Arquivo_XML()
            Insere_Espera_Circular()
            Controlador_Importacao.Validar_XML()

            ' On success no dialog is shown here. The controller's Arquivo_Validado event finishes
            ' the flow and removes the indicator.
            Return

        Catch ex As Validacao.Campo_Obrigatorio_Branco

            Mensagem_Retorno = ex.Message

            ' Only a missing "Caminho do Arquivo" is mapped to the path box. Its message is shown
            ' there and focus returns to it.
            Select Case ex.Nome_Campo

                Case "Caminho do Arquivo"

                    Caminho_Arquivo_Importar.Mensagem_Erro = Mensagem_Retorno
                    Retorno = Caminho_Arquivo_Importar

            End Select

        Catch ex As Exception

            Mensagem_Retorno = ex.Message

        End Try

        ' Reached only after an exception. The callback removes the wait indicator once the user
        ' closes the message.
        Dialogo.Exibir(Tela_Raiz_Importar_XML,
                       Tela_Em_Si_Importar_XML,
                       "Atenção",
                       Mensagem_Retorno,
                       Nothing,
                       Nothing,
                       False,
                       "",
                       Tamanhos_Dialogo_Modal.Media,
                       Nothing,
                       Retorno,
                       Sub() Remove_Espera_Circular(),
                       "",
                       TextAlignment.Center,
                       False,
                       True,
                       False)

    End Sub

    Private Sub Gravar_Importacao()

        Insere_Espera_Circular()
        ' Completion is signalled by the controller's Terminou_Gravar event, whose handler removes
        ' the indicator inserted just before this call.
        Controlador_Importacao.Gravar_Importacao()

    End Sub

#End Region

#End Region

End Class
