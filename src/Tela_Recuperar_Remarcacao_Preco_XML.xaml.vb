' Recovers product prices from an XML file exported before a price markdown. The user picks a
' file, and the controller loads and validates it. The controller's Arquivo_Validado event then
' shows either the product grid or the error grid. Saving needs at least one row marked Remarcar
' and a confirmation dialog; the controller's Terminou_Gravar event then ends the wait spinner,
' shows the result, clears the screen and writes a log entry. Picking a new file, clearing and
' closing the screen all first ask about unsaved data when the grid has rows and the error list is
' empty.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Funcoes.Visibilidade
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Classe_Dados.Util.Log
Imports S9_Excecao
Imports S9_Utilitarios_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador

Public Class Tela_Recuperar_Remarcacao_Preco_XML
    Inherits JaltaRioTela_Acoplavel

    'Variável para armazenar o enumerador do controle na tela de log
    Private _Tela_Enum As Tela_Origem_Logs = Tela_Origem_Logs.Tela_Recuperar_Remarcacao_Preco_XML
    ''' <summary>
    ''' Passed to Arquivos_Ajuda.Abrir_Ajuda when F1 is pressed, so the help that opens matches this
    ''' screen.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Tela_Origem_Logs
        Get
            Return _Tela_Enum
        End Get
    End Property

#Region "Variaveis Globais"

    ''' <summary>
    ''' Declared WithEvents so the Terminou_Gravar and Arquivo_Validado handlers below attach as
    ''' soon as the field is assigned.
    ''' </summary>
    Private WithEvents _Controlador_Importacao As Classe_Remarcacao_Preco_Importar_XML
    Public ReadOnly Property Controlador_Importacao As Classe_Remarcacao_Preco_Importar_XML
        Get
            ' Lazily created on first read; later code that uses the backing field directly
            ' depends on this property having been read earlier in the same flow.
            If _Controlador_Importacao Is Nothing Then _Controlador_Importacao = New Classe_Remarcacao_Preco_Importar_XML
            Return _Controlador_Importacao
        End Get
    End Property

    'Espera circular
    Private _Espera_Circular_Importar As Espera_Circular

    ''' <summary>
    ''' A new dialog is assigned on every save attempt; WithEvents re-attaches the Dialogo_Concluido
    ''' handler to each one.
    ''' </summary>
    Private WithEvents _Dialogo_Gravar As Dialogo

#End Region

    Public Sub New()
        InitializeComponent()
        ' Bindings in the XAML resolve against this screen, for example the path text box
        ' refreshed through its binding expression.
        DataContext = Me
    End Sub

#Region "Metodos"

#Region "Botao Alterar Caminho"

    Private Sub B_Alterar_Caminho_Click(sender As Object, e As Windows.RoutedEventArgs) Handles B_Alterar_Caminho.Click

        ' A grid with rows and no import errors means a valid file is loaded but not saved, so the
        ' user is warned before it is replaced.
        If DataGrid_Importar.Items.Count > 0 And Controlador_Importacao.Lista_Erros_Importacao.Count = 0 Then
            Dim Mensagem_Aviso As String = "Existem alterações não gravadas. Deseja sair assim mesmo?"
            ' Mostrar returns the caption of the chosen button; "Não" is also the default, and
            ' choosing it leaves the current import untouched.
            If Dialogo_Modal.Mostrar("Atenção", Mensagem_Aviso, B_Limpar, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},, "Não") = "Não" Then Return
        End If

        Dim Busca As New Forms.OpenFileDialog
        With Busca
            .Multiselect = False
            .Filter = "Documento XML (.xml)|*.xml"

            'SETA DIRETORIO INICIAL DE BUSCA
            .InitialDirectory = Controlador_Importacao.Controlador_Configuracoes.CAMINHO_ARQUIVO_XML

        End With

        ' Cancelling the file picker returns here, after the warning, without changing the loaded
        ' data.
        If Busca.ShowDialog = Windows.Forms.DialogResult.Cancel OrElse Busca.FileName = String.Empty Then Exit Sub

        'Atribui o nome do arquivo ao controlador de importação
        _Controlador_Importacao.Caminho_Arquivo = Busca.FileName
        ' Clears any inline error from an earlier failed import before the new attempt.
        Caminho_Arquivo_Importar.Mensagem_Erro = String.Empty
        ' Re-reads the bound path so the text box shows the newly chosen file.
        Caminho_Arquivo_Importar.GetBindingExpression(TextBox.TextProperty).UpdateTarget()

        'Importa o arquivo xml para o datagrid
        Importar_XML()

    End Sub

#End Region

#Region "Botao Gravar"

    Private Sub B_Gravar_Importacao_Click() Handles B_Gravar_Importacao.Click

        'Verifica se existe algum produto marcado para fazer a recuperacao 
        Dim Linhas_Marcadas_Remarcar = (From P In Controlador_Importacao.Lista_Produtos Where P.Remarcar).Count

        'Caso não tenha nenhuma linha marcada para recuperar
        If Linhas_Marcadas_Remarcar = 0 Then

            ' No confirmation is offered when nothing is marked; the user gets a notice instead
            ' and the save stops here.
            Dialogo.Exibir(Tela_Raiz_Importar_XML, Tela_Em_Si_Importar_XML, "Atenção", "Ao menos uma linha deve ser marcada para fazer a recuperação de preços.",,,, "",, Nothing, B_Limpar)
            Exit Sub

        End If

        'Cria o novo dialogo e executa a gravação dos dados
        _Dialogo_Gravar = New Dialogo(Tela_Raiz_Importar_XML, Tela_Em_Si_Importar_XML, "Atenção", "O preço dos produtos selecionados serão alterados para o preço que eles tinham em " & _Controlador_Importacao.Data_Exportacao_XML.Value.ToShortDateString & ". Deseja realmente continuar?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},, "Não",,, B_Limpar)

    End Sub

#End Region

#Region "B_Limpar_Click"

    Private Sub B_Limpar_Click() Handles B_Limpar.Click
        If DataGrid_Importar.Items.Count > 0 And Controlador_Importacao.Lista_Erros_Importacao.Count = 0 Then

            Dim Mensagem_Aviso As String = "Existem alterações não gravadas. Deseja sair assim mesmo?"
            If Dialogo_Modal.Mostrar("Atenção", Mensagem_Aviso, B_Limpar, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},, "Não") = "Não" Then Return
        End If

        'Volta tudo ao normal
        SetVisibilidade_Atual(Grid_Produtos, Visibility.Collapsed)
        SetVisibilidade_Atual(Grid_Erros_Importacao, Visibility.Collapsed)

        ' Resets the controller's data; the following UpdateTarget makes the path text box reflect
        ' the cleared path.
        Controlador_Importacao.Limpar_Dados()
        Caminho_Arquivo_Importar.GetBindingExpression(TextBox.TextProperty).UpdateTarget()

        B_Alterar_Caminho.Focus()
    End Sub

#End Region

    Private Sub _Dialogo_Gravar_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Gravar.Dialogo_Concluido

        ' Any answer other than the exact caption "Não" goes on to save.
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        Gravar_Importacao()

    End Sub

    Private _Ajuda_Importar_XML_Remarcacao_Preco As Ajuda_Importar_Xml_Preco_Remarcacao
    Private Sub B_Ajuda_Remarcacao_Preco_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Remarcacao_Preco.MouseDown

        ' A new help popup is only created when none exists or the previous one has closed, so
        ' repeated clicks do not stack popups.
        If _Ajuda_Importar_XML_Remarcacao_Preco Is Nothing OrElse _Ajuda_Importar_XML_Remarcacao_Preco.Situacao = JaltaRioPopup_Situacao.Fechado Then

            _Ajuda_Importar_XML_Remarcacao_Preco = New Ajuda_Importar_Xml_Preco_Remarcacao

            _Ajuda_Importar_XML_Remarcacao_Preco.Mostrar(CType(Me, UserControl), B_Ajuda_Remarcacao_Preco)

        End If

    End Sub

    ''' <summary>
    ''' Raised by the controller once Gravar_Importacao finishes, closing the spinner opened in
    ''' Gravar_Importacao.
    ''' </summary>
    Private Sub _Controlador_Importacao_Terminou_Gravar() Handles _Controlador_Importacao.Terminou_Gravar

        'Fecha a espera circular
        Remove_Espera_Circular()

        'Mostra a mensagem final
        Dialogo.Exibir(Tela_Raiz_Importar_XML, Tela_Em_Si_Importar_XML, "Atenção", "Recuperação de preços realizada com sucesso.",,,, "",, Nothing, B_Alterar_Caminho, Sub()
                                                                                                                                                                             'Volta tudo ao normal
                                                                                                                                                                             SetVisibilidade_Atual(Grid_Produtos, Visibility.Collapsed)
                                                                                                                                                                             ' Runs when the success dialog closes, resetting the
                                                                                                                                                                             ' screen the same way B_Limpar_Click does but
                                                                                                                                                                             ' without the unsaved-data question.
                                                                                                                                                                             SetVisibilidade_Atual(Grid_Erros_Importacao, Visibility.Collapsed)
                                                                                                                                                                             Controlador_Importacao.Limpar_Dados()
                                                                                                                                                                             Caminho_Arquivo_Importar.GetBindingExpression(TextBox.TextProperty).UpdateTarget()
                                                                                                                                                                         End Sub)

        Dim Descricao_Log As String = "Recuperou preços"

        ' Logs the recovery under the Cadastros module with this screen and action.
        Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Cadastros,
                         S9_Classe_Dados.Util.Log.[Enum].Telas.Recuperar_Remarcacao_Preco_XML,
                         S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Recuperou_Preco, Descricao_Log)

    End Sub

    ''' <summary>
    ''' Ocorreu_Erros decides which of the two grids is visible, so exactly one of them shows after
    ''' each validation.
    ''' </summary>
    Private Sub _Controlador_Importacao_Arquivo_Validado(Ocorreu_Erros As Boolean) Handles _Controlador_Importacao.Arquivo_Validado

        If Ocorreu_Erros Then
            'Caso tenha erros
            SetVisibilidade_Atual(Grid_Erros_Importacao, Visibility.Visible)
            SetVisibilidade_Atual(Grid_Produtos, Visibility.Collapsed)
        Else
            'Caso não tenha erros
            SetVisibilidade_Atual(Grid_Produtos, Visibility.Visible)
            SetVisibilidade_Atual(Grid_Erros_Importacao, Visibility.Collapsed)

        End If

        ' Focus moves to the save button only through the callback of the spinner's removal.
        Remove_Espera_Circular(Sub() Me.B_Gravar_Importacao.Focus())

    End Sub

    Private Sub UC_Remarcacao_Preco_Importar_XML_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Keys are marked handled by default; only Case Else hands unlisted keys back to normal
        ' processing.
        e.Handled = True

        Select Case e.Key

            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Key.F2
                ' Shortcuts call the click handlers directly, so they first check that the button
                ' is enabled.
                If B_Gravar_Importacao.IsEnabled Then
                    B_Gravar_Importacao.Focus()
                    B_Gravar_Importacao_Click()
                End If

            Case Key.Escape
                ' Fechar goes through Cabecalho_Antes_Fechar, so the unsaved-data question also
                ' applies to Escape.
                If Cabecalho.IsEnabled Then Cabecalho.Fechar()

            Case Key.F5
                If B_Limpar.IsEnabled Then
                    B_Limpar.Focus()
                    B_Limpar_Click()
                End If

            ' F11 is marked handled with no action, so it does not pass on to other handlers.
            Case Key.F11

            Case Else
                e.Handled = False

        End Select

    End Sub

    Private Sub Cabecalho_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Cabecalho.Antes_Fechar

        If DataGrid_Importar.Items.Count > 0 And Controlador_Importacao.Lista_Erros_Importacao.Count = 0 Then

            Dim Mensagem_Aviso As String = "Existem alterações não gravadas. Deseja sair assim mesmo?"
            ' Answering "Não" sets e.Cancelar, which keeps the screen open.
            If Dialogo_Modal.Mostrar("Atenção", Mensagem_Aviso, B_Limpar, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},, "Não") = "Não" Then e.Cancelar = True
        End If

    End Sub

    Private Sub Tela_Recuperar_Remarcacao_Preco_XML_Loaded() Handles Me.Loaded
        ' Moves keyboard focus to the first focusable element once the screen has loaded.
        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Sub B_Imprimir_Click() Handles B_Imprimir.Click
        DataGrid_Importar.Imprimir("Dados da Importação")
    End Sub

#Region "Espera Circular"

    Private Sub Insere_Espera_Circular()
        'Espera circular
        _Espera_Circular_Importar = New Espera_Circular With {.Focusable = False, .IsTabStop = False}
        Exibir_Tela(_Espera_Circular_Importar, Tela_Raiz_Importar_XML, Tela_Em_Si_Importar_XML)
    End Sub

    ''' <summary>
    ''' The optional callback goes to Ocultar_Tela, letting callers act after the spinner is hidden.
    ''' </summary>
    Private Sub Remove_Espera_Circular(Optional Callback_Retorno As Animacoes.Opacidade_CallBack = Nothing)
        Ocultar_Tela(_Espera_Circular_Importar,,,, Callback_Retorno)
    End Sub

    Private Sub Importar_XML()

        'Sub para detectar eventos nos campos que serao importados do XML, como erros por exemplo
        Dim Mensagem_Erro As String = String.Empty
        ' Focus returns to the file button after an error unless a specific field is to blame.
        Dim Objeto_Foco As UIElement = B_Alterar_Caminho
        ' The spinner is shown after loading but before validation; validation ends through the
        ' Arquivo_Validado event, which removes it.
        Try
            'Inicia a importacao do arquivo XML para o datagrid
            Controlador_Importacao.Carregar_Arquivo_XML()

            'Insere a espera circular
            Insere_Espera_Circular()

            'Valida o arquivo
            Controlador_Importacao.Validar_XML()

            ' On success the error dialog below is skipped.
            Exit Sub

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            Mensagem_Erro = ex.Message

            ' Only a blank "Caminho do Arquivo" gets an inline error on the path box and receives
            ' focus; other blank fields only show the message.
            Select Case ex.Nome_Campo
                Case "Caminho do Arquivo"
                    Caminho_Arquivo_Importar.Mensagem_Erro = Mensagem_Erro
                    Objeto_Foco = Caminho_Arquivo_Importar
            End Select

        Catch ex As Exception
            Mensagem_Erro = ex.Message
        End Try

        ' The dialog's close callback removes the spinner, covering a failure during validation
        ' after the spinner was inserted.
        Dialogo.Exibir(Tela_Raiz_Importar_XML, Tela_Em_Si_Importar_XML, "Atenção", Mensagem_Erro,,,, "",, Nothing, Objeto_Foco, Sub() Remove_Espera_Circular())

    End Sub

    'Inicia o processo de gravacao dos dados no banco de dados
    Private Sub Gravar_Importacao()
        'Insere a espera circular
        Insere_Espera_Circular()

        ' Returns without waiting for the save; completion arrives through the Terminou_Gravar
        ' event.
        Controlador_Importacao.Gravar_Importacao()

    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Sends the controller's list of import errors to a report for printing.
    ''' </summary>
    Private Sub Botao_Imprimir_Erros_Click(sender As Object, e As RoutedEventArgs) Handles Botao_Imprimir_Erros.Click
        ' Cria um novo relatório
        Dim Relatorio As New Classe_Recupera_Erros_Apos_Remarcacao_Relatorio

        'Chama o metodo que cria e exibe o relatório com os dados da importação
        Relatorio.Abrir_Relatorio_Recupera_Precos_Apos_Remarcacao_Protdutos_Com_Erros(Controlador_Importacao.Lista_Erros_Importacao)
    End Sub

End Class
