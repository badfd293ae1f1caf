' Code-behind for a WPF screen that builds a letter to account customers, lets the user save and
' load the letter text as .CCC files, and prints it through a controller object that also serves
' as the screen's data context. Printing starts on a worker thread. The controller calls back
' through two events: one asks the user to confirm the e-mail count on the UI thread, and the
' other hides the wait indicator and opens the report. The file path and the wait indicator are
' fields shared between these steps. Customer search opens an embedded search screen and resizes
' this screen around it.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports JaltaRio_Funcoes.Ex_Conversores
Imports JaltaRio_Funcoes.Ex_Data
Imports JaltaRio_Funcoes.Ex_Enumeradores
Imports JaltaRio_Funcoes.Ex_GUI
Imports JaltaRio_Funcoes.Ex_String
Imports JaltaRio_Funcoes.Ex_Telas
Imports JaltaRio_Funcoes.Ex_Validacao
Imports JaltaRioControls
Imports S9_Ambiente.Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Classe_Relatorios
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Formatacao
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Recursos.Recursos
Imports S9_Recursos.Recursos.Enum_Icones
Imports S9_Telas.Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext,
        S9_Classe_Dados.Cli_For,
        S9_Classe_Dados.Cli_For,
        S9_Classes.Classe_Cli_For,
        S9_Telas.Tela_Cli_For)
Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Util

Public Class Tela_Carta_Cliente_Conta_Caderno : Inherits JaltaRioTela_Acoplavel
#Region "Declarações privadas"

    ''' <summary>
    ''' Key passed to the help system when F1 is pressed.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Tela_Origem_Logs = 119

#End Region
#Region "Controlador"
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext,
            S9_Classe_Dados.Cli_For,
            S9_Classe_Dados.Cli_For,
            Classe_Cli_For,
            Tela_Cli_For)
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below attach to whichever instance the
    ''' Controlador property creates.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Financeiro_Conta_Caderno_Carta_Email
    ''' <summary>
    ''' Creates the controller on first read and then always returns the same instance, so the
    ''' DataContext and every handler share one object.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_Financeiro_Conta_Caderno_Carta_Email
        Get
            If _Controlador Is Nothing Then
                _Controlador = New Classe_Financeiro_Conta_Caderno_Carta_Email
            End If
            Return _Controlador
        End Get
    End Property
#End Region
#Region "Construtores"
    Sub New()

        InitializeComponent()

        ' Set before the filter is filled, so the bindings read the same instance that the
        ' following lines change.
        DataContext = Controlador

        With Controlador.Filtro
            ' Defaults the branch filter to the current branch. Desabilita_Buscas is set only
            ' while the three values are assigned and is cleared right after.
            With .Detalhe_Filial
                .Desabilita_Buscas = True

                .Valor_Salvar = Filial_Atual.Instancia.Ordem
                .Valor_Chave = CInt(Filial_Atual.Instancia.Codigo)
                .Valor_Detalhe = Filial_Atual.Instancia.Nome

                .Desabilita_Buscas = False
            End With
        End With

        ' The branch field is mandatory unless corporate mode is enabled.
        Filial_Busca.Requerido = Not Seguranca.Habilita_Corporate

    End Sub


#End Region
#Region "Processator"
    Private Sub B_Gravar_Texto_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar_Texto.Click

        '|---------------------------------------------------------------------------------------|
        '| Processator que grava as configurações de um determinado relatório                    |
        '|---------------------------------------------------------------------------------------|
        Dim _DialogoSave As New Forms.SaveFileDialog
        With _DialogoSave
            ' The filter and the starting folder match B_Ler_Texto_Click, so files saved here show
            ' up when the user loads text.
            .Filter = "Texto Carta para Cliente com Conta | *.CCC"
            .InitialDirectory = Sistema.StartUpPath
            If Not _DialogoSave.ShowDialog = Forms.DialogResult.Cancel Then
                If Not _DialogoSave.FileName = "" Then
                    ' This path is kept in the Caminho_Arquivo field and later passed to
                    ' Abrir_Relatorio when printing. Loading a file does not change it.
                    Caminho_Arquivo = _DialogoSave.FileName
                    ' The check ignores case and matches anywhere in the path, so "carta.ccc"
                    ' is kept as it is.
                    If Caminho_Arquivo.IndexOf(".CCC", StringComparison.OrdinalIgnoreCase) < 0 Then Caminho_Arquivo &= ".CCC"

                    ' The file is written with the default StreamWriter encoding and replaces any
                    ' existing file of the same name.
                    Dim Arquivo As New StreamWriter(Caminho_Arquivo)
                    Arquivo.Write(Controlador.Texto_Cliente)
                    Arquivo.Flush()
                    Arquivo.Close()

                End If
            End If
        End With

    End Sub
    Private Sub B_Ler_Texto_Click(sender As Object, e As RoutedEventArgs) Handles B_Ler_Texto.Click

        '|---------------------------------------------------------------------------------------|
        '| Processator que permite selecionar uma determinada configuração e ela carrega nos     |
        '| controles                                                                             |
        '|---------------------------------------------------------------------------------------|

        '------------------------------ buscando o arquivo ------------------------------------|
        Dim _DialogoOpen As New Forms.OpenFileDialog
        With _DialogoOpen
            .Filter = "Texto Carta para Cliente com Conta | *.CCC"
            .InitialDirectory = Sistema.StartUpPath
        End With

        If Not _DialogoOpen.ShowDialog = Forms.DialogResult.Cancel Then
            If Not _DialogoOpen.FileName = "" Then
                '|--- copiando o arquivo----|
                Dim _Arquivo = _DialogoOpen.FileName

                Dim Arquivo As New StreamReader(_Arquivo)
                Dim Conteudo_Arquivo As String = ""
                ' ReadToEnd keeps the line endings, so the text is loaded exactly as it was saved.
                While Not Arquivo.EndOfStream
                    ' The loop runs once, because ReadToEnd consumes the whole stream and
                    ' EndOfStream then becomes true.
                    Conteudo_Arquivo &= Arquivo.ReadToEnd
                End While
                Arquivo.Close()

                'preencher os controles
                Controlador.Texto_Cliente = Conteudo_Arquivo
                Exit Sub
            End If
        End If

    End Sub
#End Region
#Region "Eventos"

    Private Sub B_Ajuda_Data_Inicial_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Data_Inicial.MouseUp
        ' This Static variable survives between clicks. A new popup is created only when none
        ' exists or the last one is no longer open, so repeated clicks while it is open do
        ' nothing.
        Static _ajudaDataPopup As Ajuda_Conta_Caderno_Data
        If _ajudaDataPopup Is Nothing OrElse Not _ajudaDataPopup.Situacao = JaltaRioPopup_Situacao.Aberto Then
            _ajudaDataPopup = New Ajuda_Conta_Caderno_Data()
            _ajudaDataPopup.Mostrar(Me, B_Ajuda_Data_Inicial, Nothing)
        End If
    End Sub

    Private Sub B_Ajuda_Margem_Superior_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Margem_Superior.MouseUp
        ' Follows the same single-open-popup rule as the date help above.
        Static _ajudaMargemPopup As Ajuda_Carta_Cliente_Conta_Caderno_Margem_Superior
        If _ajudaMargemPopup Is Nothing OrElse Not _ajudaMargemPopup.Situacao = JaltaRioPopup_Situacao.Aberto Then
            _ajudaMargemPopup = New Ajuda_Carta_Cliente_Conta_Caderno_Margem_Superior
            _ajudaMargemPopup.Mostrar(Me, B_Ajuda_Margem_Superior, Nothing)
        End If
    End Sub

    Private Sub Cliente_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Cliente_Busca.Clicou_Lupa

        ' A new search screen is built on every lupa click. Assigning it to the WithEvents field
        ' moves the Terminou_Pesquisa handling to this instance.
        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext,
                S9_Classe_Dados.Cli_For,
                S9_Classe_Dados.Cli_For,
                Classe_Cli_For,
                Tela_Cli_For)("Clientes - Busca",
                                          New String() {"Busca_Simples_CliFor",
                                          "Busca_Media_CliFor",
                                          "Busca_Completa_CliFor"},
                                          "Estilo_Expander_Busca_Financeiro",
                                          "Estilo_Borda_Externa_Financeiro",
                                          "Nome",
                                          New CustomerSupplierSearchFilterView(),
                                          Nothing, Nothing, False, False, Nothing, "",
                                          "Últimos Acessados", Nothing, True, Nothing, False, Versao_Shop.UMA_EMPRESA, New Classe_Cli_For(False, False), Nothing, Nothing,
                                          "",
                                          Nothing)

        ' Limits the search to active records of type client only, with city and state cleared and
        ' three records per page.
        With _Pesquisa_Cliente.Controlador.Controlador_Filtro
            .Ativo = True

            .Cidade = String.Empty
            .UF = String.Empty
            .Registros_Pagina = 3

            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
        End With

        ' Photo loading is switched on only for the full layout. It is set here for the initial
        ' layout, and the handler keeps it in step when the user changes templates.
        AddHandler _Pesquisa_Cliente.Alterou_Template, AddressOf PesquisaClienteAlterouTemplate
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

        Dim _owner As Window = Janela_Responsavel
        Dim _element As FrameworkElement = Me
        ' The height animation runs first. Its completion sets the final height and, when the
        ' owner is a JaltaRioJanela_Host, resizes the window width to the search's minimum.
        Animar_Altura(_element, CInt(_element.ActualHeight), CInt(_Pesquisa_Cliente.Altura_Minima),
                      Nothing,
                      100, 0, _
          Sub()
              _element.Height = _Pesquisa_Cliente.Altura_Minima
              If TypeOf _owner Is JaltaRioJanela_Host Then _owner.Width = _Pesquisa_Cliente.Largura_Minima
          End Sub, False)
        ' When the width animation finishes, the search screen is made transparent, opened with
        ' the typed customer text, faded in, and the host window height is matched.
        Animar_Largura(_element, CInt(_element.ActualWidth), CInt(_Pesquisa_Cliente.Largura_Minima),
                       Nothing,
                       100, 0, Sub()
                                   _Pesquisa_Cliente.Opacity = 0
                                   _Pesquisa_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Data_Compras_De, Cliente_Busca.Text, Nothing, Cliente_Busca, False, True, True, True, True)
                                   Extensoes_Opacidade.Exibir(_Pesquisa_Cliente, 100, 0, Nothing, True)
                                   _element.Width = _Pesquisa_Cliente.Largura_Minima
                                   If TypeOf _owner Is JaltaRioJanela_Host Then _owner.Height = _Pesquisa_Cliente.Altura_Minima
                               End Sub, False)

    End Sub

    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Filial_Busca.Clicou_Lupa
        ' Opens the branch search, which writes its choice into Detalhe_Filial. Filial_Busca is
        ' passed as the field that receives it.
        Controlador.Filtro.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca",
                                                     Cliente_Busca, Nothing, Filial_Busca.Text,
                                                     Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing,
                                                     Filial_Busca, False, False, Estilo_Borda_Fundo_Modulos.Financeiro,
                                                     Nothing, 0, True, True, True, "")
    End Sub

    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As S9_Classe_Dados.Cli_For) _
        Handles _Pesquisa_Cliente.Terminou_Pesquisa
        Dim Duracao As Decimal = 100
        Dim _element As FrameworkElement = Me
        ' The screen shrinks back to Tela_Raiz's minimum size whether or not the search was
        ' cancelled. The selection is copied only afterwards.
        Animar_Altura(_element, CInt(_element.ActualHeight), CInt(Tela_Raiz.MinHeight),
                      Nothing,
                      CInt(Duracao), 0, Sub() _element.Height = Tela_Raiz.MinHeight, True)
        Animar_Largura(_element, CInt(_element.ActualWidth), CInt(Tela_Raiz.MinWidth),
                       Nothing,
                       CInt(Duracao), 0, Sub() _element.Width = Tela_Raiz.MinWidth, True)

        If Cancelado Then
            Exit Sub
        End If

        ' Copies the chosen customer's Ordem, Codigo and Nome into the filter, with
        ' Desabilita_Buscas set only during the assignments.
        With Controlador.Filtro.Detalhe_Cli_For
            .Desabilita_Buscas = True

            .Valor_Salvar = Entidade_Selecionada.Ordem
            .Valor_Chave = Entidade_Selecionada.Codigo
            .Valor_Detalhe = Entidade_Selecionada.Nome

            .Desabilita_Buscas = False
        End With

    End Sub

    Private Sub _Controlador_Confirma_Envio_Emails(args As Classe_Financeiro_Conta_Caderno_Carta_Email.Confirma_Envio_EmailsArgs) _
        Handles _Controlador.Confirma_Envio_Emails
        ' Invoke is synchronous, so the worker thread that raised this event waits until the user
        ' answers. The controller then reads args.Cancelar after the dialog closes.
        Dispatcher.Invoke(Sub()
                              ' With no e-mails to send, the user is told so and the run is
                              ' cancelled without asking.
                              If args.Qtde = 0 Then
                                  Dialogo_Modal.Mostrar("Atenção", "Não existem e-mails para serem enviados.", B_Imprimir,
                                                        Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Medio)
                                  args.Cancelar = True
                                  Exit Sub
                              End If

                              ' Cancelar becomes true only when the answer is "Não", which is also
                              ' the default button. For example, Qtde = 3 asks "Serão enviados 3
                              ' e-mail(s)" and answering "Sim" lets the sending go on.
                              args.Cancelar = Dialogo_Modal.Mostrar("Atenção", String.Format("Serão enviados {0} e-mail(s). Deseja continuar?", args.Qtde),
                                        B_Imprimir, New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                        False, "Não", Tamanhos_Dialogo_Modal.Medio) = "Não"
                          End Sub)
    End Sub

    Private Sub _Controlador_Processo_Selecao_Relatorio_Concluido() _
        Handles _Controlador.Processo_Selecao_Relatorio_Concluido
        Dim _texto As String

        ' BeginInvoke queues this work on the UI thread without blocking the worker that raised
        ' the event.
        Dispatcher.BeginInvoke(Sub()
                                   'ocultar tela de espera:
                                   Ocultar_Tela(_Tela_Espera, 300, 0, True, Sub()
                                                                               '|---  margens do relatório ---|
                                                                               Dim MARGEM_SUPERIOR = Controlador.Controlador_Configuracao.MARGEM_SUPERIOR
                                                                               Dim TIPO_MARGEM_SUPERIOR = Ler_Item(Of Tipo_Margem, String)(Controlador.Controlador_Configuracao.TIPO_MARGEM_SUPERIOR, False)
                                                                               ' The stored margin is used only for the AUTOMATICO
                                                                               ' type. Any other type replaces it with the value
                                                                               ' Ler_Adicional gives for that type.
                                                                               If Not TIPO_MARGEM_SUPERIOR = Tipo_Margem.AUTOMATICO Then MARGEM_SUPERIOR = Ler_Adicional(TIPO_MARGEM_SUPERIOR)

                                                                               ' The letter is held as RTF and is passed to the
                                                                               ' report as plain text.
                                                                               _texto = Relatorio.ConvertRtfToText(_Controlador.Texto_Cliente)

                                                                               '| Envia o relatório imprimível para o gerenciador de relatórios:
                                                                               Controlador.Abrir_Relatorio(Caminho_Arquivo,
                                                         _texto,
                                                         MARGEM_SUPERIOR,
                                                         Controlador.Controlador_Configuracao.MARGEM_ESQUERDA,
                                                         _Controlador.MSSQL_GetDate())


                                                                               '| Adiciona log: ficou no gravar o email e quando o relatorio abre mostra e-mail
                                                                               Dim Log_Descricao As String
                                                                               ' The log entry records the option chosen in
                                                                               ' Combo_Opcoes at print time.
                                                                               Log_Descricao = "Imprimiu relatório - " & Combo_Opcoes.Text
                                                                               S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.FINANCEIRO,
                                                                                        S9_Classe_Dados.Util.Log.[Enum].Telas.CARTA_CONTA_CADERNO,
                                                                                        S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.VISUALIZOU_IMPRESSAO,
                                                                                        Log_Descricao)
                                                                           End Sub,
                               False, Nothing)
                                   ' The field is cleared right after the hide is requested,
                                   ' outside the completion callback, so the next print creates a
                                   ' new wait indicator.
                                   _Tela_Espera = Nothing
                               End Sub)
    End Sub

    '| Variáveis do processo:
    Dim _Tela_Espera As Espera_Circular

    '| Processos do arquivo:
    Dim Caminho_Arquivo As String

    ''' <summary>
    ''' Async Sub, so the click handler returns at once and errors thrown in the task are not
    ''' returned to the caller. The wait indicator stays up until the controller raises
    ''' Processo_Selecao_Relatorio_Concluido.
    ''' </summary>
    <DebuggerStepThrough()>
    Private Async Sub Imprimir()

        '|---------------------------------------------------------------------------------------|
        '| Cria relatório em formato de texto para depois passar para a classe realizar a       |
        '| prévia                                                                                |
        '|---------------------------------------------------------------------------------------|
        _Tela_Espera = Exibir_Espera("Aguarde, verificando dados....", Tela_Raiz, Tela_Em_Si, )
        ' The selection runs off the UI thread, so the controller's events arrive on a worker
        ' thread and are sent to the Dispatcher in the handlers above.
        Await Task.Run(Sub() Controlador.Inicia_Selecao_Contas_Email_Carta())

    End Sub

#End Region
#Region "Eventos principais"
    Private Sub PesquisaClienteAlterouTemplate(send As Object, Nome_Template As String)
        ' Keeps photo loading on only while the full template is shown.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
    End Sub

    Private Sub B_Imprimir_Click() Handles B_Imprimir.Click
        Imprimir()
    End Sub

    Private Sub Tela_Carta_Cliente_Conta_Caderno_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        '|---------------------------------------------------------------------------------------|
        '| Eventos que abrem os processos:
        '|---------------------------------------------------------------------------------------|
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                ' F2 behaves like the print button only while that button is enabled. It also
                ' moves focus to the button.
                If B_Imprimir.IsEnabled Then
                    B_Imprimir.Focus()
                    B_Imprimir_Click()
                End If
            Case Key.Escape
                ' Escape closes the screen only while the control buttons are enabled.
                If Botoes_Controle_Tela.IsEnabled Then Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Carta_Cliente_Conta_Caderno_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire more than once, and the Static flag limits the initial focus to the
        ' first time.
        Static _hasFocusedOnLoad As Boolean = False
        If _hasFocusedOnLoad Then Exit Sub
        _hasFocusedOnLoad = True

        If Filial_Busca.IsEnabled Then
            Filial_Busca.Focus()
        Else
            B_Imprimir.Focus()
        End If
    End Sub

    Private Sub B_Gravar_Margens_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar_Margens.Click
        '|---------------------------------------------------------------------------------------|
        '| Processator que grava as configurações de um determinado relatório                    |
        '|---------------------------------------------------------------------------------------|
        Controlador.Controlador_Configuracao.Salvar_Configuracoes(False)
    End Sub

    Private Sub Data_Compras_Ate_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Data_Compras_Ate.Data_Selecionada_Changed
        ' Choosing the end date clears the start date's error and warning, but only when an error
        ' message is present.
        If Not String.IsNullOrEmpty(Data_Compras_De.Mensagem_Erro) Then
            Data_Compras_De.Mensagem_Erro = ""
            Data_Compras_De.Mensagem_Atencao = ""
        End If
    End Sub

    Private Sub Cliente_Fechamento_Conta_Checked(sender As Object, e As RoutedEventArgs) Handles Cliente_Fechamento_Conta.Checked
        ' The closing-day field is usable only while the account-closing option is checked. The
        ' Unchecked handler below disables it again.
        Dia_Fechamento_Conta.IsEnabled = True
    End Sub

    Private Sub Cliente_Fechamento_Conta_UnChecked(sender As Object, e As RoutedEventArgs) Handles Cliente_Fechamento_Conta.Unchecked
        Dia_Fechamento_Conta.IsEnabled = False
    End Sub

#End Region

End Class
