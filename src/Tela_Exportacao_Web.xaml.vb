' A docked WPF screen where the user picks a destination folder and export options, then runs the
' export of products and clients on a background task while a circular wait animation covers the
' screen. The controller is both the data context for the bindings and the event source. The
' screen calls its Exportar on a worker thread, and its Concluiu_Exportacao event brings control
' back to the UI thread, where the wait animation is hidden and a summary dialog is shown. The
' wait animation field is shared by the start and completion paths and is cleared once the
' completion handler uses it.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls

Public Class Tela_Exportacao_Web
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Passed to the help opener on F1 so that this screen's help is shown.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Exportacao_Web
    ''' <summary>
    ''' Set when an export starts and reset to Nothing after completion; a completion event that
    ''' arrives while it is Nothing shows no dialog.
    ''' </summary>
    Dim _Espera_Circular As Espera_Circular
    ''' <summary>
    ''' WithEvents is what allows Concluiu_Exportacao to be handled below with a Handles clause.
    ''' </summary>
    WithEvents _Controlador As Classe_Exportacao_Web
    Public Sub New()
        InitializeComponent()
        _Controlador = New Classe_Exportacao_Web
        DataContext = _Controlador
    End Sub

    Private Sub Tela_Exportacao_Web_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method keeps its value for this instance across Loaded
        ' events, so the focus and visibility setup runs only on the first load.
        Static Controle_Carregamento As Boolean = False
        If Controle_Carregamento Then Exit Sub
        Controle_Carregamento = True

        ' Focus first moves to the next element; when Habilita_Corporate is false it is then taken
        ' by the export button.
        MoveFocus(New System.Windows.Input.TraversalRequest(FocusNavigationDirection.Next))
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            B_Exportar.Focus()
        End If
        'Config
        Check_Pesquisa_1.Visibility = If(Ambiente.Configuracao_Produto.USAR_PESQUISA1 AndAlso Ambiente.Configuracao_Produto.PESQUISA_1.Trim.Length > 0, Visibility.Visible, Visibility.Collapsed)
        ' Each search checkbox is shown only when its option is on and its label has non-blank
        ' text; for example, USAR_PESQUISA2 true with PESQUISA_2 = "  " leaves it collapsed.
        Check_Pesquisa_2.Visibility = If(Ambiente.Configuracao_Produto.USAR_PESQUISA2 AndAlso Ambiente.Configuracao_Produto.PESQUISA_2.Trim.Length > 0, Visibility.Visible, Visibility.Collapsed)
        Check_Pesquisa_3.Visibility = If(Ambiente.Configuracao_Produto.USAR_PESQUISA3 AndAlso Ambiente.Configuracao_Produto.PESQUISA_3.Trim.Length > 0, Visibility.Visible, Visibility.Collapsed)
    End Sub

#Region "SelecionarPasta"
    Private Sub B_Escolher_Arquivo_Click(sender As Object, e As RoutedEventArgs) Handles B_Escolher_Arquivo.Click
        Funcoes.Limpa_Mensagens_Erro(Me)

        Dim Dialogo As New System.Windows.Forms.FolderBrowserDialog

        With Dialogo

            'Seta as opções personalizadas
            .RootFolder = System.Environment.SpecialFolder.Desktop
            .ShowNewFolderButton = False
            .SelectedPath = "C:\\"
            .Description = "Selecione a pasta destino dos arquivos de exportação"

        End With

        'Mostra o diálogo
        Dim Resultado As System.Windows.Forms.DialogResult = Dialogo.ShowDialog

        'Diz qual diretório foi escolhido
        If Resultado = System.Windows.Forms.DialogResult.Cancel Then
        Else
            ' Only a non-empty chosen path replaces the controller's export path; cancelling
            ' leaves the previous path unchanged.
            If Not Dialogo.SelectedPath = "" Then
                _Controlador.Caminho_Da_Exportacao = Dialogo.SelectedPath
            End If
        End If

    End Sub
#End Region

    Private Sub B_Exportar_Click() Handles B_Exportar.Click
        Exportar()
    End Sub

    ''' <summary>
    ''' Nothing runs after the Await; completion is handled in Concluiu_Exportacao, which the
    ''' controller raises.
    ''' </summary>
    Private Async Sub Exportar()
        _Espera_Circular = New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Tela_Raiz, Tela_Em_Si)
        Await Task.Run(Sub() _Controlador.Exportar())
    End Sub

    Private Sub Concluiu_Exportacao(Exportou_Prod_Serv As Boolean, Exportou_Cli_For As Boolean) Handles _Controlador.Concluiu_Exportacao
        ' The event can be raised on the worker thread, so all UI work is posted to the
        ' Dispatcher.
        Dispatcher.BeginInvoke(
            Sub()
                If _Espera_Circular IsNot Nothing Then
                    Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 300, 0, True,
                        Sub()
                            Dim Msg As String = ""
                            ' A line is added only for each category whose export type is not
                            ' NaoExporta. For example, products exported and clients selected but
                            ' none found gives "Produtos exportados com sucesso." followed by a
                            ' new line and "Nenhum cliente localizado."
                            If _Controlador.Tipo_Exportacao_Produto <> Ex_Enumeradores.Ler_Codigo(Enumerador.Opcoes_Produtos_Exportar_Web.NaoExporta) Then
                                If Exportou_Prod_Serv Then
                                    Msg = "Produtos exportados com sucesso."
                                Else
                                    Msg = "Nenhum produto localizado."
                                End If
                            End If
                            If _Controlador.Tipo_Exportacao_Cliente <> Ex_Enumeradores.Ler_Codigo(Enumerador.Opcoes_Clientes_Exportar_Web.NaoExporta) Then
                                If Exportou_Cli_For Then
                                    ' A line break is inserted only when Msg already holds the
                                    ' product line.
                                    Msg &= If(String.IsNullOrWhiteSpace(Msg), "", vbNewLine) & "Clientes exportados com sucesso."
                                Else
                                    Msg &= If(String.IsNullOrWhiteSpace(Msg), "", vbNewLine) & "Nenhum cliente localizado."
                                End If
                            End If

                            ' When neither category produced output, the controller is asked to
                            ' delete the generated files.
                            If Not Exportou_Prod_Serv AndAlso Not Exportou_Cli_For Then
                                _Controlador.Excluir_Arquivos
                            End If

                            ' The dialog is shown even when Msg is empty, which happens if both
                            ' export types are NaoExporta.
                            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Exportação", Msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Exportar, Nothing, "", TextAlignment.Center, False, True, False)
                        End Sub, False, Nothing)
                    ' Cleared right after the hide starts, so a repeated completion event finds
                    ' Nothing and is ignored.
                    _Espera_Circular = Nothing
                End If
            End Sub)
    End Sub

    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        ' Opens the branch search, starting from whatever is typed in Text_Filial.
        _Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Tipo_Clientes, Nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "Nome", Nothing, Nothing, Nothing, Text_Filial, True, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Tela_Exportacao_Web_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front; Case Else undoes this so that other keys keep propagating.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Key.F2
                ' F2 respects the button's enabled state, so it cannot start an export the button
                ' would not allow.
                If B_Exportar.IsEnabled Then
                    B_Exportar_Click()
                End If
            Case Key.Escape
                If Botoes_Controle_Tela.IsEnabled Then
                    Botoes_Controle_Tela.Fechar()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    ''' <summary>
    ''' Swallowing the double-click stops it from reaching the handler that would maximize the
    ''' window.
    ''' </summary>
    Private Sub Tela_Exportacao_Web_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        'deixando em branco para retirar o evento e parar com a maximização do sistema
        e.Handled = True
    End Sub

    Private Sub Button_Marcar_Todos_Click(sender As Object, e As RoutedEventArgs) Handles Button_Marcar_Todos.Click
        _Controlador.Exporta_Todos_Prod_Serv = Not _Controlador.Exporta_Todos_Prod_Serv
    End Sub

    Private Sub Dtp_Final_Clientes_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Dtp_Final_Clientes.Data_Selecionada_Changed
        ' Picking an end date clears the start date's error and warning, but only if an error is
        ' currently shown.
        If Not String.IsNullOrEmpty(Dtp_Inicial_Clientes.Mensagem_Erro) Then
            Dtp_Inicial_Clientes.Mensagem_Erro = ""
            Dtp_Inicial_Clientes.Mensagem_Atencao = ""
        End If
    End Sub

    Private Sub Dtp_Final_Produtos_Clientes_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Dtp_Final_Produtos.Data_Selecionada_Changed
        If Not String.IsNullOrEmpty(Dtp_Inicial_Produtos.Mensagem_Erro) Then
            Dtp_Inicial_Produtos.Mensagem_Erro = ""
            Dtp_Inicial_Produtos.Mensagem_Atencao = ""
        End If
    End Sub

    Private Sub B_Ajuda_Xmls_Adicionais_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Xmls_Adicionais.MouseUp
        Static Popup_Ajuda_Xmls_Adicionais As Ajuda_Xmls_Adicionais
        ' The Static local keeps the last popup; a new one is created only when none exists or the
        ' previous one is closed, so repeated clicks do not open duplicates.
        If Popup_Ajuda_Xmls_Adicionais Is Nothing OrElse Popup_Ajuda_Xmls_Adicionais.Situacao = JaltaRioPopup_Situacao.Fechada Then
            Popup_Ajuda_Xmls_Adicionais = New Ajuda_Xmls_Adicionais
            Popup_Ajuda_Xmls_Adicionais.Mostrar(Me, B_Ajuda_Xmls_Adicionais, Nothing)
        End If
    End Sub

End Class
