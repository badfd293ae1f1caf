' A WPF screen that exports NF-e or NFC-e XML files into a folder the user picks. The constructor
' builds the controller for the given document kind and makes it the DataContext, so the filter
' fields bind to its Controlador_Filtro. Exporting runs in order: license and edition checks, a
' write test on the folder, then a wait overlay, Executa_Pesquisa and two log entries. The overlay
' is hidden by the Terminou_Exportacao handler, by Pesquisa_Concluida when it carries an
' exception, or by a catch block that points the error at the offending field. The client lookup
' enlarges the screen before opening a search panel, and shrinks it back once a client is chosen.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_Excecao
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados

Public Class Tela_NFe_Exportar_XML
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Read-only to callers, but for NFC-e the constructor writes the backing field _Tela_Enum. The
    ''' value chosen is what F1 help and Grava_Log use.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Nota_Fiscal_Exportar

#Region "Variaveis"
    ''' <summary>
    ''' WithEvents is what lets the Pesquisa_Concluida and Terminou_Exportacao handlers below attach
    ''' to this instance.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Movimento_NFe_Exportar_XML
    Private WithEvents _Dialogo_Erro As Dialogo

    ''' <summary>
    ''' A single overlay instance, shown at the start of every export and hidden on each way out.
    ''' </summary>
    Private Espera As Espera_Circular = New Espera_Circular()

    ''' <summary>
    ''' Created on the first lupa click in Prepara_Fornecedor_Cliente and reused after that, so its
    ''' handlers stay attached to one instance.
    ''' </summary>
    Private WithEvents _Pesquisa_Cli_For As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)

#End Region
#Region "Construtor"
    Public Sub New(Identificacao_Documento As Enumerador.Movimento.Identificacao_Documento)
        InitializeComponent()
        _Controlador = New Classe_Movimento_NFe_Exportar_XML(Identificacao_Documento)
        _Identificacao_Documento = Identificacao_Documento

        If Identificacao_Documento = Enumerador.Movimento.Identificacao_Documento.NFCe Then

            _Tela_Enum = Enumerador.Tela_Origem_Logs.NFC_e_Exportar

            Cab_Nome.Text = "NFC-e - Exportar XML Distribuição"

            ' The filter's movement type is fixed to "S" for NFC-e, whatever the XAML default is.
            _Controlador.Controlador_Filtro.Tipo_Movimento = "S"

            Tipo.IsEnabled = False
            Label_Tipo.Text = "NFC-e de"

            Icone_Corporate.Visibility = Visibility.Collapsed

            For Each nome_campo As FrameworkElement In {Filial_Codigo, Cliente_Codigo, Tipo, Tipo_Exportacao, Date_Data_Inicial, Date_Data_Final}
                nome_campo.SetBinding(IsEnabledProperty, "")
                nome_campo.IsEnabled = True
            Next

        End If

        ' Dados
        Me.DataContext = _Controlador
        ' VB's And binds tighter than Or, so this reads (NFe and (Loja edition or no NF-e
        ' license)) or (NFC-e and no NFC-e license). These match the checks in B_Exportar_Click.
        ' And and Or do not short-circuit, so every license flag is read.
        If _Identificacao_Documento = Enumerador.Movimento.Identificacao_Documento.NFe And (Ambiente.Sistema.Instancia.Versao_ACP_Rodando = Ambiente.Versao_Shop.Loja Or Ambiente.NFe.Tem_NFe = False) Or
                _Identificacao_Documento = Enumerador.Movimento.Identificacao_Documento.NFCe And Ambiente.NFCe.Tem_NFCe = False Then
            Filial_Codigo.IsEnabled = False
            Cliente_Codigo.IsEnabled = False
            Tipo.IsEnabled = False
            Tipo_Exportacao.IsEnabled = False
            Date_Data_Inicial.IsEnabled = False
            Date_Data_Final.IsEnabled = False
            Caminho.IsEnabled = False
            B_Alterar_Caminho.IsEnabled = False
        End If

    End Sub


#End Region
#Region "Propriedades"

    Private _Identificacao_Documento As Enumerador.Movimento.Identificacao_Documento
#End Region
#Region "Metodos"

    ''' <summary>
    ''' Retorno_Foco is forwarded as the focus target. When it is Nothing, the callback moves focus
    ''' to the next element instead, so focus never stays on a closed dialog.
    ''' </summary>
    Public Sub Exibir_Dialogo(Titulo As String, Mensagem As String, Optional Retorno_Foco As UIElement = Nothing, Optional Dialogo_Erro As Boolean = False)
        Dialogo.Exibir(Tela_Raiz, Tela_em_Si, Titulo, Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Retorno_Foco,
                       New Dialogo.CallBack_Opcional(Sub()
                                                         If Retorno_Foco Is Nothing Then
                                                             MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                                         End If
                                                     End Sub),
                       "", TextAlignment.Center, Dialogo_Erro)
    End Sub

#End Region
#Region "Controles da tela"

    ''' <summary>
    ''' The folder picker is the WinForms FolderBrowserDialog, shown modally.
    ''' </summary>
    Private Sub B_Alterar_Caminho_Click(sender As Object, e As RoutedEventArgs) Handles B_Alterar_Caminho.Click
        Dim selecionar_pasta As New System.Windows.Forms.FolderBrowserDialog()

        Dim resultado As System.Windows.Forms.DialogResult = selecionar_pasta.ShowDialog()

        ' A cancelled pick or an empty path leaves the current folder unchanged.
        If resultado <> System.Windows.Forms.DialogResult.Cancel AndAlso selecionar_pasta.SelectedPath <> String.Empty Then
            _Controlador.Controlador_Filtro.Caminho = selecionar_pasta.SelectedPath
            Caminho.Mensagem_Erro = String.Empty
            ' After the field's error is cleared, UpdateTarget pulls the new Caminho from the
            ' filter into the text box.
            Caminho.GetBindingExpression(TextBox.TextProperty).UpdateTarget()
        End If
    End Sub

    Private Sub Tela_Carregada() Handles MyBase.Loaded
        ' Focus starts on the branch field, the first filter.
        Filial_Codigo.Focus()
    End Sub
    Private Sub Tela_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown

        ' The key is marked handled up front and only Case Else releases it. F1, F2 and Escape are
        ' therefore consumed even when the button or the close control is disabled.
        e.Handled = True

        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                ' Checking IsEnabled keeps F2 from exporting while the button is disabled. The
                ' handler ignores sender and e.
                ' The focus moves to the button first, as a click moves it, so the box being typed
                ' in (the note numbers, the dates) hands its value on (LostFocus) before the export.
                If B_Exportar.IsEnabled Then B_Exportar.Focus()
                If B_Exportar.IsEnabled Then B_Exportar_Click(Nothing, Nothing)
            Case Key.Escape
                ' Escape closes the screen only when its control buttons are enabled.
                If Botoes_Controle_Tela.IsEnabled Then Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select

    End Sub

    ''' <summary>
    ''' Each check below shows its message with focus returning to B_Exportar and then exits, so
    ''' nothing is searched until the edition, license and folder checks have all passed.
    ''' </summary>
    Private Sub B_Exportar_Click(sender As Object, e As RoutedEventArgs) Handles B_Exportar.Click

        If _Identificacao_Documento = Enumerador.Movimento.Identificacao_Documento.NFe Then

            If Ambiente.Sistema.Instancia.Versao_ACP_Rodando = Ambiente.Versao_Shop.Loja Then
                Dialogo_Modal.Mostrar("Atenção", "Essa tela é exclusiva Corporate/Corporate Plus.",
                                       B_Exportar, Nothing, Nothing, False, "OK",
                                       Tamanhos_Dialogo_Modal.Pequeno)
                Exit Sub
            End If
            If Ambiente.NFe.Tem_NFe = False Then
                Dialogo_Modal.Mostrar("Atenção", "Licença para Nota Fiscal Eletrônica não encontrada.",
                                      B_Exportar, Nothing, Nothing, False, "OK",
                                      Tamanhos_Dialogo_Modal.Pequeno)
                Exit Sub
            End If

        End If
        ' And evaluates both sides, so Tem_NFCe is read even for NF-e. The result only matters for
        ' NFC-e.
        If _Identificacao_Documento = Enumerador.Movimento.Identificacao_Documento.NFCe And Ambiente.NFCe.Tem_NFCe = False Then
            Dialogo_Modal.Mostrar("Atenção", "Licença para Nota Fiscal ao Consumidor Eletrônica não encontrada.",
                                  B_Exportar, Nothing, Nothing, False, "OK",
                                  Tamanhos_Dialogo_Modal.Pequeno)
            Exit Sub
        End If

        ' A path that does not exist stops here with its own message before any write is tried.
        If IO.Directory.Exists(_Controlador.Controlador_Filtro.Caminho) Then

            Try
                ' Write test: a randomly named file is created with a 1-byte buffer and
                ' DeleteOnClose, and the empty Using closes it at once, which removes it. A
                ' permission or I/O error on create leads to the catch and stops the export.
                Using fs = IO.File.Create(IO.Path.Combine(_Controlador.Controlador_Filtro.Caminho, IO.Path.GetRandomFileName()), 1, IO.FileOptions.DeleteOnClose)
                End Using
            Catch ex As Exception
                Dialogo_Modal.Mostrar("Atenção", "Não foi possível acessar o caminho informado para salvar o arquivo de envio." & vbCrLf & "Verifique no Windows se você possui permissão para gravar arquivos no caminho informado.",
                                      B_Exportar, Nothing, Nothing, False, "OK",
                                      Tamanhos_Dialogo_Modal.Pequeno)
                Exit Sub
            End Try
        Else
            Dialogo_Modal.Mostrar("Atenção", "O caminho informado para a exportação não foi encontrado.",
                                      B_Exportar, Nothing, Nothing, False, "OK",
                                      Tamanhos_Dialogo_Modal.Pequeno)
            Exit Sub
        End If

        ' Default focus target for an error dialog. The typed catches replace it with the failing
        ' field, and an unmatched Nome_Campo leaves it on the button.
        Dim Controle As Object = B_Exportar

        Try

            ' On success the overlay is not hidden here. That is left to the controller's events.
            Modulo_Animacoes.Exibir_Tela(Espera, Tela_Raiz, Tela_em_Si)

            ' Executa Pesquisa
            _Controlador.Executa_Pesquisa()


            Dim Log_Descricao As String = ""
            ' Builds text such as "Exportou NFC-e de <name> por <name>". The filter's
            ' Tipo_Movimento string is mapped to its Tipo_Movimento enum item, and
            ' Tipo_Emissao_Nota's integer is mapped to its Tipo_Exportacao_Nota item, before each
            ' enum name is read. Label_Tipo.Text is "NFC-e de" in NFC-e mode.
            Log_Descricao = "Exportou " & Label_Tipo.Text & " " &
                                JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(
                                                            JaltaRio_Funcoes.Ex_Enumeradores.Ler_Item(Of Enumerador.Movimento.Tipo_Movimento, String)(_Controlador.Controlador_Filtro.Tipo_Movimento, False)
                                                          ) &
                                " por " &
                                JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(
                                                            JaltaRio_Funcoes.Ex_Enumeradores.Ler_Item(Of Enumerador.Movimento.NFe.Tipo_Exportacao_Nota, Integer)(_Controlador.Controlador_Filtro.Tipo_Emissao_Nota, False)
                                                          )

            ' The screen code in the log depends on the document kind, so NF-e and NFC-e exports
            ' are logged separately.
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.MOVIMENTO,
                                                  If(_Identificacao_Documento = Enumerador.Movimento.Identificacao_Documento.NFCe,
                                                     S9_Classe_Dados.Util.Log.[Enum].Telas.EXTERNO_NFCE_EXPORTAR_XML,
                                                     S9_Classe_Dados.Util.Log.[Enum].Telas.EXTERNO_NFE_EXPORTAR_XML),
                                                  S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.NENHUM,
                                                  Log_Descricao)


            ' A second log entry through Grava_Log, tagged with Tela_Enum. Both entries are
            ' written whenever Executa_Pesquisa returns without throwing, whatever count
            ' Terminou_Exportacao reports.
            Grava_Log("NFe XML Exportado", Tipo_Log.Exportacao)


        Catch ex As Campo_Obrigatorio_Branco

            ' Nome_Campo is matched as an exact string, so a renamed field in the controller's
            ' validation falls through and focus stays on the button.
            Select Case ex.Nome_Campo
                Case "Tipo"
                    Tipo.Mensagem_Erro = ex.Message
                    Controle = Tipo

                Case "Filial"
                    Filial_Codigo.Mensagem_Erro = ex.Message
                    Controle = Filial_Codigo

                Case "Data Inicial"
                    Date_Data_Inicial.Mensagem_Erro = ex.Message
                    Controle = Date_Data_Inicial

                Case "Data Final"
                    Date_Data_Final.Mensagem_Erro = ex.Message
                    Controle = Date_Data_Final

                Case "Nota Inicial"
                    Nota_Inicial.Mensagem_Erro = ex.Message
                    Controle = Nota_Inicial

                Case "Nota Final"
                    Nota_Final.Mensagem_Erro = ex.Message
                    Controle = Nota_Final

                Case "Caminho"
                    Caminho.Mensagem_Erro = ex.Message
                    Controle = Caminho

            End Select

            ' The overlay is hidden before the dialog opens, so the dialog is not left behind it.
            Modulo_Animacoes.Ocultar_Tela(Espera)

            Exibir_Dialogo("Atenção", ex.Message, Controle)

        Catch ex As Campo_Incorreto

            ' Only these four fields are checked for incorrect values. Any other name still shows
            ' the message, with focus on the button.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    Date_Data_Inicial.Mensagem_Erro = ex.Message
                    Controle = Date_Data_Inicial

                Case "Nota Inicial"
                    Nota_Inicial.Mensagem_Erro = ex.Message
                    Controle = Nota_Inicial

                Case "Nota Final"
                    Nota_Final.Mensagem_Erro = ex.Message
                    Controle = Nota_Final

                Case "Caminho"
                    Caminho.Mensagem_Erro = ex.Message
                    Controle = Caminho

            End Select

            Modulo_Animacoes.Ocultar_Tela(Espera)

            Exibir_Dialogo("Atenção", ex.Message, Controle)

        Catch ex As Campo_Corporate

            ' A Campo_Corporate named "Tipo" marks Tipo_Exportacao, not the Tipo field.
            Select Case ex.Nome_Campo
                Case "Tipo"
                    Tipo_Exportacao.Mensagem_Erro = ex.Message
                    Controle = Tipo_Exportacao
            End Select

            Modulo_Animacoes.Ocultar_Tela(Espera)

            Exibir_Dialogo("Atenção", ex.Message, Controle)


        Catch ex As Exception

            ' No focus target is given, so after this dialog focus moves to the next element.
            Exibir_Dialogo("Atenção", ex.Message)

            Modulo_Animacoes.Ocultar_Tela(Espera)

        End Try

    End Sub

    Private Sub _Dialogo_Erro_Dialogo_Concluido(ByVal Dialogo As Dialogo, ByVal e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Erro.Dialogo_Concluido
        ' The control to focus comes from the dialog's extra parameters. When none was passed,
        ' focus is left alone.
        Dim Controle As UIElement = DirectCast(e.Parametros_Adicionais, UIElement)
        If Controle Is Nothing Then Exit Sub
        Controle.Focus()
    End Sub

#End Region
#Region "Classe"

    Private Sub _Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida
        ' Only a failed search is handled here. A successful one is left to Terminou_Exportacao,
        ' which hides the overlay and reports the count.
        If Not IsNothing(e.Exception) Then
            Exibir_Dialogo("Atenção", e.Exception.Message, B_Exportar)
            Modulo_Animacoes.Ocultar_Tela(Espera)
        End If
    End Sub

    Private Sub _Controlador_Terminou_Exportacao(Qtde As Integer) Handles _Controlador.Terminou_Exportacao
        Modulo_Animacoes.Ocultar_Tela(Espera)
        ' With Qtde 0 the user is told no notes were found. With Qtde 3 the message reads "3
        ' item(s) exportados.". A negative count hides the overlay and shows nothing.
        If Qtde = 0 Then Exibir_Dialogo("Atenção", "Não foram encontradas NFe para serem exportadas.", B_Exportar)
        If Qtde > 0 Then Exibir_Dialogo("", Qtde & " item(s) exportados.", B_Exportar)
    End Sub

#End Region
#Region "Busca" 'Telas_Busca.vb

    Private Sub Cliente_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Cliente_Codigo.Clicou_Lupa
        ' The client field is both the focus target after a pick and after a cancel, and the text
        ' already typed seeds the search.
        Prepara_Fornecedor_Cliente(Cliente_Codigo, Cliente_Codigo.Text, Cliente_Codigo, False)
    End Sub

    Private Sub Prepara_Fornecedor_Cliente(Retorno_Foco As Control, Texto_Inicial As String, Retorno_Foco_Cancelamento As Control, Optional Fornecedor As Boolean = True)
        ' First use only. The template wiring and photo flag are set up once for the reused
        ' instance.
        If _Pesquisa_Cli_For Is Nothing Then

            _Pesquisa_Cli_For = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)("Cliente - Busca",
                                                                                                               {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                                                               "Estilo_Expander_Busca_Movimento",
                                                                                                               "Estilo_Borda_Externa_Movimento",
                                                                                                               "Nome",
                                                                                                               New CustomerSupplierSearchFilterView(),
                                                                                                               Nothing,
                                                                                                               Nothing,
                                                                                                               False,
                                                                                                               False,
                                                                                                               Nothing,
                                                                                                               "",
                                                                                                               "Últimos Acessados",
                                                                                                               Nothing,
                                                                                                               True,
                                                                                                               Nothing,
                                                                                                               False,
                                                                                                               Ambiente.Versao_Shop.Loja,
                                                                                                               New Classe_Cli_For(False, False))
            AddHandler _Pesquisa_Cli_For.Alterou_Template, Sub(send As Object, Nome_Template As String) _Pesquisa_Cli_For.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
            _Pesquisa_Cli_For.Controlador.Pesquisar_Fotos = (_Pesquisa_Cli_For.Layout_Inicial = "Busca_Completa_CliFor")
            _Pesquisa_Cli_For.MinHeight = ActualHeight
            _Pesquisa_Cli_For.MinWidth = ActualWidth

        End If

        ' The target size is set to 532 by 908 on every open, and both animations below grow the
        ' screen to it.
        _Pesquisa_Cli_For.MinHeight = 532
        _Pesquisa_Cli_For.MinWidth = 908

        ' Copied into locals so the animation callbacks, which run after this method returns,
        ' capture fixed references.
        Dim _Janela_Responsavel As Window = Janela_Responsavel
        Dim _Tela As FrameworkElement = Me
        ' The screen grows to the search size over 100 ms. The host window is resized only when it
        ' is a JaltaRioJanela_Host.
        Modulo_Animacoes.Animar_Altura(_Tela, _Tela.ActualHeight, _Pesquisa_Cli_For.MinHeight, Nothing, 100, 0,
                                New Animacoes.Opacidade_CallBack(
                                Sub()
                                    _Tela.Height = _Pesquisa_Cli_For.MinHeight
                                    If TypeOf _Janela_Responsavel Is JaltaRioControls.JaltaRioJanela_Host Then
                                        _Janela_Responsavel.Width = _Pesquisa_Cli_For.MinWidth
                                    End If
                                End Sub), False)
        ' The search opens only in the width animation's callback, after 100 ms. It starts at
        ' opacity 0 and fades in over 100 ms, and the host window's height is set there only when
        ' the host is a JaltaRioJanela_Host.
        Modulo_Animacoes.Animar_Largura(_Tela, _Tela.ActualWidth, _Pesquisa_Cli_For.MinWidth, Nothing, 100, 0,
                                    New Animacoes.Opacidade_CallBack(
                                    Sub()
                                        _Pesquisa_Cli_For.Opacity = 0
                                        _Pesquisa_Cli_For.Abrir_Selecao(Tela_Raiz, Tela_em_Si, Retorno_Foco, Texto_Inicial, New Thickness(30, 25, 30, 25), Retorno_Foco_Cancelamento, False, Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)
                                        JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Cli_For, 100, 0, Nothing, True)
                                        _Tela.Width = _Pesquisa_Cli_For.MinWidth
                                        If TypeOf _Janela_Responsavel Is JaltaRioControls.JaltaRioJanela_Host Then
                                            _Janela_Responsavel.Height = _Pesquisa_Cli_For.MinHeight
                                        End If
                                    End Sub), False)
    End Sub

    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For) Handles _Pesquisa_Cli_For.Terminou_Pesquisa

        Dim _Janela_Responsavel As Window = Janela_Responsavel
        Dim Tela_Tela As FrameworkElement = Me

        ' Both animations return the screen to Tela_Raiz's minimum size, whether or not a client
        ' was chosen.
        Modulo_Animacoes.Animar_Altura(Tela_Tela, Tela_Tela.ActualHeight, Tela_Raiz.MinHeight, Nothing, 100, 0,
                                New Animacoes.Opacidade_CallBack(
                                Sub()
                                    Tela_Tela.Height = Tela_Raiz.MinHeight
                                End Sub), True)

        Modulo_Animacoes.Animar_Largura(Tela_Tela, Tela_Tela.ActualWidth, Tela_Raiz.MinWidth, Nothing, 100, 0,
                                New Animacoes.Opacidade_CallBack(
                                Sub()
                                    Tela_Tela.Width = Tela_Raiz.MinWidth
                                End Sub), True)


        ' The filter changes only when a client was returned and the search was not cancelled. Its
        ' Ordem becomes the saved value, Codigo the key shown and Nome the description.
        If Entidade_Selecionada IsNot Nothing Then
            If Cancelado = True Then
                Exit Sub
            End If
            _Controlador.Controlador_Filtro.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
            _Controlador.Controlador_Filtro.Detalhe_Cli_For.Valor_Chave = Entidade_Selecionada.Codigo
            _Controlador.Controlador_Filtro.Detalhe_Cli_For.Valor_Detalhe = Entidade_Selecionada.Nome
        End If

    End Sub


#Region "Filiais"
    Private Sub Filial_Codigo_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Filial_Codigo.Clicou_Lupa
        ' Branch selection is handled by the filter's Detalhe_Filial. Filial_Codigo's text seeds
        ' the search, and focus returns to Filial_Codigo after a pick or a cancel.
        _Controlador.Controlador_Filtro.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_em_Si, "Filiais - Busca", Filial_Codigo, Nothing, Filial_Codigo.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Filial_Codigo)
    End Sub

#End Region
#End Region
#Region "Log"
    ''' <summary>
    ''' Writes to the Movimento module at system level under this screen's Tela_Enum, stamped with
    ''' the current branch's Ordem. The two numeric arguments are always 0 and the string is always
    ''' empty.
    ''' </summary>
    Sub Grava_Log(ByVal Descricao As String,
                  ByVal Tipo As Tipo_Log)
        S9_Utilitarios_Dados.Funcoes_Util_Dados.Gravar_Log(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Movimento,
                                                           Tela_Enum,
                                                           Tipo,
                                                           Funcoes_Util_Dados.Nivel_Log.Sistema,
                                                           Descricao,
                                                           0,
                                                           0,
                                                           "",
                                                           Ambiente.Filial_Atual.Instancia.Ordem)
    End Sub
#End Region

End Class
