' A docked WPF screen for finding receivable titles under protest, withdrawing the protest on the
' ones selected, and optionally e-mailing the client a PDF report of them. On first load,
' Limpar_Tela opens a search screen with preset filters. When that search completes, its results
' move into the controller's list, which the grid shows, and changing the grid selection updates
' the totals. The button or F2 runs the withdrawal, which awaits the controller's Retirar_Protesto
' and turns its integer result into a dialog. On success it sends the e-mail, logs the event and
' resets to a new search. Every piece of state lives in the lazily created Controlador, which is
' also the DataContext, and the layout and e-mail-server buttons write the Ordem of whatever is
' saved back into it.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Email
Imports S9_Funcoes
Imports S9_Sync_Classes
Imports System.Data.Entity
Imports S9_Utilitarios_Dados
Imports S9_Ambiente

Partial Public Class TelaAcoplavelAuxiliar
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ' F1 = Ajuda do Programa
    ' F2 = Retirar Protesto
    ' F11 = Botao Buscar Titulos
    ' ESC = Voltar

    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Cobranca_Retirar_Protesto

#Region "Controles"

    ''' <summary>
    ''' Created once by Inserir_Tela_Busca_Parcelas and reused afterwards; declared WithEvents so
    ''' that its Concluiu_Pesquisa and Cancelou_Pesquisa events reach the handlers further down.
    ''' </summary>
    Private WithEvents _Tela_Busca_Parcela As AccountsSearchScreen
    Private _Espera_Circular As Espera_Circular
    Private WithEvents _Controlador As Classe_Financeiro_Contas_Retirar_Titulos_Protesto
    Public ReadOnly Property Controlador As Classe_Financeiro_Contas_Retirar_Titulos_Protesto
        Get
            ' Lazy creation. The constructor reads this property to set the DataContext, so the
            ' backing field is filled before any handler runs; Retirar_Titulos_Protesto_Escolhidos
            ' relies on that when it reads _Controlador directly.
            If _Controlador Is Nothing Then _Controlador = New Classe_Financeiro_Contas_Retirar_Titulos_Protesto
            Return _Controlador
        End Get
    End Property

#End Region

#Region "Construtores"

    ''' <summary>
    ''' Binding the DataContext to Controlador makes every XAML binding on this screen resolve
    ''' against the same controller that the code-behind changes, and it also creates that
    ''' controller.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        DataContext = Controlador

    End Sub

#End Region

#Region "Funcoes"

    ''' <summary>
    ''' Resets the screen for a new search. It clears the editable list in the shared
    ''' Controlador_Financeiro_Contas, empties the withdrawal list if one exists, and reopens the
    ''' search screen. It runs on first load and after each successful withdrawal.
    ''' </summary>
    Private Sub Limpar_Tela()

        Controlador.Controlador_Financeiro_Contas.Inicia_Lista_Editavel(Nothing)

        If Controlador.Lista_Contas_Retirar_Protesto IsNot Nothing Then Controlador.Lista_Contas_Retirar_Protesto.Clear()

        Inserir_Tela_Busca_Parcelas()

    End Sub

    ''' <summary>
    ''' The filters and restrictions are set only when the search screen is first built. Later calls
    ''' only show the same instance again, so any filter the user changed stays as it was.
    ''' </summary>
    Private Sub Inserir_Tela_Busca_Parcelas()

        If _Tela_Busca_Parcela Is Nothing Then

            ' Deixo pré-selecionado o tipo de conta somente recebido
            Controlador.Pesquisa_Filtro.Situacao_Somente_Renegociados = True
            ' Received and protested titles are also preselected, so the first search already
            ' targets titles that can have their protest withdrawn.
            Controlador.Pesquisa_Filtro.Situacao_Recebido = True
            Controlador.Pesquisa_Filtro.Protestado = True

            ' These filter fields are removed from the search panel for this screen.
            Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes.Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Opcao_Th1)
            Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes.Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Opcao_Th2)
            Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes.Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Opcao_Th3)
            Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes.Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Opcao_Th4)
            Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes.Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Data_Referencia)
            Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes.Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Vendedor)
            Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes.Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.OS_Codigo)
            Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes.Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Centro_Resultado)
            Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes.Campos_Remover.Add(Enumerador.Financeiro.Itens_Filtro_Pesquisa.Grupo_Conta)

            ' Supplier payables are excluded from the account types. Atualiza_Tipos_De_Conta is
            ' called after that removal has been added.
            Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes.Tipos_Remover.Add(Enumerador.Financeiro.Tipos_De_Conta_Grupo.Pagar_Fornecedor)
            Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes.Atualiza_Tipos_De_Conta()

            ' The search screen gets this screen's Controlador_Financeiro_Contas, so its results
            ' land in the same controller that Transferir_Itens_Lista reads when the search
            ' completes.
            _Tela_Busca_Parcela = New AccountsSearchScreen(Controlador.Controlador_Financeiro_Contas, Nothing, True, Nothing, Nothing, 0)
            _Tela_Busca_Parcela.Titulo.Text = "Títulos em Protesto - Busca"

            ' Esconde as situações atrasadas e a vencer
            _Tela_Busca_Parcela.Exibir_Situacoes = False

            ' Torna obrigatória a filial
            _Tela_Busca_Parcela.Filial_Busca.Requerido = True

            ' None of the card-based payment forms can be chosen in this search.
            _Tela_Busca_Parcela.Permite_Forma_Grupo_Cartoes = False
            _Tela_Busca_Parcela.Permite_Formas_Pagamento_Cartao_Convenio = False
            _Tela_Busca_Parcela.Permite_Formas_Pagamento_Cartao_Credito = False
            _Tela_Busca_Parcela.Permite_Formas_Pagamento_Cartao_Debito = False

        End If

        ' Runs on every call, so a reused search screen is shown again with its earlier state.
        Exibir_Tela(_Tela_Busca_Parcela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, New System.Windows.Thickness(0), True, Nothing)

    End Sub

    ''' <summary>
    ''' Started without Await from the click and from F2; what fails is shown in a dialog.
    ''' </summary>
    Private Async Sub Retirar_Titulos_Protesto()
        ' Because this is an Async Sub started without Await, an exception from the awaited
        ' function would otherwise reach the dispatcher; here it becomes a dialog anchored on
        ' B_Retirar_Protesto.
        Try
            Await Retirar_Titulos_Protesto_Escolhidos()
        Catch ex As Exception
            Exibir_Dialogo("Atenção!", ex.Message, B_Retirar_Protesto,, TextAlignment.Center)
        End Try
    End Sub

    ''' <summary>
    ''' Exceptions thrown here leave the rest of the method unrun.
    ''' </summary>
    Private Async Function Retirar_Titulos_Protesto_Escolhidos() As System.Threading.Tasks.Task

        Dim Protesto_Em_Cartorio As Boolean

        ' The account type, stored on the controller as a string, is read as the enum. Only
        ' credit-card receivables and client receivables get through; any other type throws before
        ' Retirar_Protesto is called, so nothing is withdrawn and the caller shows the message.
        Select Case JaltaRio_Funcoes.Ex_Enumeradores.Ler_Item(Of Enumerador.Financeiro.Tipos_De_Conta_Grupo, String)(_Controlador.Tipo_Conta)
            Case Enumerador.Financeiro.Tipos_De_Conta_Grupo.Receber_Cartao_Credito
                Protesto_Em_Cartorio = True

            Case Enumerador.Financeiro.Tipos_De_Conta_Grupo.Receber_Cliente
                Protesto_Em_Cartorio = False

            Case Else
                Throw New System.Exception("Favor selecionar títulos de Contas a Receber para prosseguir!")

        End Select

        ' The result code drives everything below: -1 to -4 are known failures, any value above
        ' zero is success, and zero or any other negative falls to the Else branch. The text typed
        ' in Informacoes_Historico goes along as the history.
        Dim _Result As Integer = Await Controlador.Retirar_Protesto(Controlador.Lista_Contas_Retirar_Protesto, Controlador.Informacoes, Historico:=Informacoes_Historico.Text)

        Dim _Prefixo As String = ""

        ' The suffix depends on Tela_Origem and not on the account type checked above; it ends the
        ' titles, messages and e-mail subject. A screen opened from Contas_A_Receber gets "contas
        ' a receber!", any other origin "cartões a receber!".
        If Tela_Origem = Enumerador.Financeiro.Tela_De_Origem.Contas_A_Receber Then _Prefixo = "contas a receber!" Else _Prefixo = "cartões a receber!"

        ' For example, a result of -3 shows the controller's own Retorno_Erro, while 0 or -5 also
        ' reach Else but fail its > 0 test and show Retorno_Erro under the withdrawal title.
        Select Case _Result

            Case -1
                'Sem número de parcelas selecionadas
                Exibir_Dialogo("Atenção!", "Você não pode retirar títulos do protesto sem selecionar as parcelas!", B_Retirar_Protesto,, TextAlignment.Center)

            Case -2
                'Banco de dados em modo offline
                Sistema_Em_Modo_Offline("retirar títulos do protesto")

            Case -3
                'Filial não habilitada para lançamentos
                Exibir_Dialogo("Atenção!", Controlador.Retorno_Erro, B_Retirar_Protesto,, TextAlignment.Center)

            Case -4
                'Filial Inexistente
                Exibir_Dialogo("Atenção!", "Você não pode retirar um título do protesto sem configurar uma filial!", B_Retirar_Protesto,, TextAlignment.Center)

            Case Else

                If _Result > 0 Then


                    ' Finds the company name used as the e-mail sender. The address complement
                    ' named "OUTROS" is preferred, then the first complement. If either exists,
                    ' its Filial replaces the current one; if the branch has no complements, the
                    ' current branch is used as it is.
                    Dim _Filial As Filiais = Ambiente.Filial_Atual.Instancia
                    Dim _Endereco As Filial_Complemento_Endereco = _Filial.Complementos_Endereco.Where(Function(f) f.Nome_Localidade = "OUTROS").FirstOrDefault
                    If _Endereco Is Nothing Then _Endereco = _Filial.Complementos_Endereco.FirstOrDefault
                    If _Endereco IsNot Nothing Then _Filial = _Endereco.Filial

                    If Check_Enviar_Email.IsChecked Then

                        ' The attachments folder of the layout is needed only to send the e-mail. It is checked after the
                        ' protest has already been withdrawn; if it throws, the success message, the install log and the
                        ' screen reset below are all skipped.
                        If Not IO.Directory.Exists(Controlador.Filial_Busca.Configuracao_Email_Retirar_Titulo.Email_Pasta_Anexo_Boletos) Then Throw New System.Exception("A pasta anexos do layout não existe, favor verificar!")

                        'Busca o email do cliente
                        Controlador.Buscar_Email()

                        ' The report is built only from rows marked Selecionado. The boolean
                        ' argument is True only when the financial setting for classifying values
                        ' is Valor_Livre_Contabil, and the number of forecast months comes from
                        ' the same configuration.
                        Dim r As New Relatorios.Titulos_Protesto.Protesto_Titulos_Cliente.Controlador(Controlador.Controlador_Financeiro_Contas, Controlador.Lista_Contas_Retirar_Protesto.Where(Function(f) f.Selecionado).ToList, Controlador.Filial_Busca.Configuracao_Email_Retirar_Titulo, Ambiente.Filial_Atual.Instancia, (JaltaRio_Funcoes.Ex_Enumeradores.Ler_Item(Of Enumerador.Formas_Classificar_Valores_Financeiro_Contas, String)(Controlador.Config_Financeiro.Conta_Forma_Classificar_Valores) = Enumerador.Formas_Classificar_Valores_Financeiro_Contas.Valor_Livre_Contabil), Controlador.Config_Financeiro.Conta_Meses_Imprimir_Previsao)

                        ' The PDF is named after the report title inside the layout's attachments
                        ' folder: folder "D:\Anexos" and title "Titulos" give
                        ' "D:\Anexos\Titulos.pdf". A file already at that path is used as the
                        ' export target.
                        Dim CaminhoAnexoPDF As String = Controlador.Filial_Busca.Configuracao_Email_Retirar_Titulo.Email_Pasta_Anexo_Boletos & "\" & r.Titulo & ".pdf"

                        'Define o arquivo de exportação
                        r.Exportador = New Exportador(CaminhoAnexoPDF)

                        'Exporta o arquivo
                        r.Exportar_PDF()

                        'Cria o anexo do email
                        Dim Arquivo_Anexo As Anexo = New Anexo(CaminhoAnexoPDF)

                        'Envia o email para o cliente
                        Enviar_Email(Controlador.Controlador_Financeiro_Contas.Cliente_Email_Busca, "Protesto de Títulos " & _Prefixo, Controlador.Filial_Busca.Configuracao_Email_Retirar_Titulo, "Protesto de Títulos " & _Prefixo, _Filial.Razao_Social, Arquivo_Anexo)

                        'Apaga o arquivo
                        Try
                            ' A failed delete is ignored so that it can't hide the success
                            ' message. If sending the e-mail throws, this line is never reached
                            ' and the PDF stays in the folder.
                            IO.File.Delete(CaminhoAnexoPDF)
                        Catch ex As Exception
                        End Try

                    End If

                    Dim _MsgAdicional As String = ""

                    ' The extra sentence is added only when the e-mail option is checked, which
                    ' matches the branch above that actually sent it.
                    If Check_Enviar_Email.IsChecked Then _MsgAdicional = " Um Email foi enviado ao cliente."

                    Exibir_Mensagem("Retirar Protesto Títulos " & _Prefixo, "Protesto dos Títulos " & _Prefixo & " retirado com sucesso!" & _MsgAdicional, JaltaRioControls.JaltaRioMensagem.TipoMensagem.Informacao, JaltaRioControls.JaltaRioPopup_Size.TamanhoMedio)

                Else
                    ' Reached for a result of zero or a negative code not handled above; the
                    ' controller's Retorno_Erro explains the failure.
                    Exibir_Dialogo("Retirar Protesto Títulos " & _Prefixo, Controlador.Retorno_Erro, B_Retirar_Protesto,, TextAlignment.Center)

                End If

        End Select

        ' Logging and the reset happen only on success, so after any failure the selection and the
        ' typed history stay on screen for another try.
        If _Result > 0 Then

            Try
                ' A failure in the installation log e-mail is ignored so that the screen is still
                ' reset.
                Enviar_Email_Log_Instalacao(Descricao:="Retirar Protesto Títulos " & _Prefixo & ": Retirado!", Filial:=Ambiente.Filial_Atual.Instancia.Ordem)
            Catch ex As Exception
            End Try

            Limpar_Tela()

        End If

    End Function

#End Region

#Region "UserControls"

    ' Me Loaded
    Private Sub Tela_Cobranca_Retira_Titulos_Protesto_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Loaded can fire again whenever the control is put back into the visual tree. This Static
        ' flag, held per instance, makes focus move and the search open only the first time.
        Static _focusMoved As Boolean = False

        If _focusMoved Then Exit Sub
        _focusMoved = True

        MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

        Limpar_Tela()

    End Sub

    Private Sub Tela_Cobranca_Retira_Titulos_Protesto_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Keys are marked handled up front and released again in Case Else, so only the shortcuts
        ' listed here stop bubbling.
        e.Handled = True

        Select Case e.Key

            Case Key.F1
                'Ajuda
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Key.F2
                'Retirar Protesto do Título
                If B_Retirar_Protesto.IsEnabled Then B_Retirar_Protesto_Click()

            Case Key.F11
                'Buscar Titulos
                If B_Buscar_Titulos.IsEnabled Then B_Buscar_Titulos_Click()

            Case Key.Escape
                ' Escape closes the screen only while the screen itself is enabled.
                If IsEnabled Then Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False

        End Select

    End Sub

#End Region

#Region "EventosClasse_Controlador"

#Region "Buscar"

    Private Sub _Controlador_Pesquisa_Concluida() Handles _Tela_Busca_Parcela.Concluiu_Pesquisa

        ' When the search completes, its results are copied into the controller's list shown by
        ' the grid. The first row is then selected and focus moves into the grid.
        Controlador.Transferir_Itens_Lista()
        DataGrid_Titulos_Retirar_Protesto.SelectedIndex = 0

        'Move o foco para o datagrid
        DataGrid_Titulos_Retirar_Protesto.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

    End Sub

#End Region

#End Region

#Region "Click"

    Private Sub B_Retirar_Protesto_Click() Handles B_Retirar_Protesto.Click

        ' Started without Await; Retirar_Titulos_Protesto catches and shows its own errors.
        Retirar_Titulos_Protesto()

    End Sub

#End Region

    ''' <summary>
    ''' Opens the detail screen that matches the origin code of the clicked row, passing the row's
    ''' Ordem. Codes not listed in any Case do nothing.
    ''' </summary>
    Public Sub Origem_Click(Sender As Object, e As JaltaRioControls.Botao_Clicado_EventArgs)
        Dim BS As View_Financeiro_Contas_Busca = e.Item
        Dim Item As View_Financeiro_Contas_Busca = e.Item

        Select Case Item.Tela_Origem

            Case JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Contas_A_Pagar), JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Contas_A_Receber), JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Previsao_Contas_A_Pagar), JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Previsao_Contas_A_Receber), JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Contas_Sem_Acerto_Previsto), JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Previsao_Bonus_A_Receber)
                Dim Tela_Conta As New Tela_Link_Financeiro_Contas(Item.Ordem, True, False, False, False)
                Exibir_Tela(Tela_Conta, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            Case JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Caixas)
                Dim Tela_Caixa As New Tela_Link_Caixa(Item.Ordem, False)
                Exibir_Tela(Tela_Caixa, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            Case JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Extrato)
                Dim Tela_Movimento As New Tela_Link_Movimento(Item.Ordem, True, True)
                Exibir_Tela(Tela_Movimento, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            Case JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Clientes), JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Contas_A_Receber_Com_Credito)
                Dim Tela_Credito As New Tela_Link_Credito_Cliente(Item.Ordem, True, True)
                Exibir_Tela(Tela_Credito, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            Case JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Itens_Pendentes)
                Dim tela_pendentes As New Tela_Link_Conta_Caderno(Item.Ordem, True)
                Exibir_Tela(tela_pendentes, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        End Select

    End Sub

    ''' <summary>
    ''' An Ordem_Layout_Email of 0 means no layout is chosen, so the editor opens to create one; any
    ''' other value opens that layout for editing. In both branches a save writes the layout's Ordem
    ''' back, so the next click edits it.
    ''' </summary>
    Private Sub B_Adicionar_Layout_Email_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Layout.Click

        Dim Tela_Layout_Email As New Tela_Configuracao_Layout_Email

        If Controlador.Ordem_Layout_Email = 0 Then

            'Novo Layout

            Tela_Layout_Email.Exibir_Sem_Tela_Busca(Tela_Raiz, Tela_Em_Si, True, False, True, True, Ambiente.Estilo_Borda_Fundo_Modulos.Cadastro)

            ' Passing 0 as the layout Ordem opens the editor on a new layout.
            Tela_Layout_Email.Editar_Layout(Enumerador.Tipo_Tela_Email.Financeiro, 0)

            'Fechou a tela de layout
            AddHandler Tela_Layout_Email.B_Voltar.Click, Sub(s, r)
                                                             ' Closing the editor with the back button after
                                                             ' creating nothing clears the error on the layout
                                                             ' list and returns focus to it.
                                                             Call New UiCallback(Sub()
                                                                                     ' Se passar aqui foi porque clicou no botão cancelar
                                                                                     Lista_Layout_Email.Mensagem_Erro = ""

                                                                                     ' Pede o foco para o componente atual
                                                                                     Lista_Layout_Email.Focus()

                                                                                 End Sub).Invoke()
                                                         End Sub

            ' Recebe o evento do Gravar
            AddHandler Tela_Layout_Email.Gravar_Layout, Sub(Layout As Configuracoes_Email_Layout, Tela_Filha As Boolean)

                                                            ' The saved layout's Ordem is stored on the
                                                            ' controller before focus moves, which makes it the
                                                            ' chosen layout for the e-mail.
                                                            Controlador.Ordem_Layout_Email = Layout.Ordem

                                                            Call New UiCallback(Sub()
                                                                                    'Pede o foco para o componente atual
                                                                                    Lista_Layout_Email.Focus()

                                                                                End Sub).Invoke()
                                                        End Sub

        Else

            'Editar Layout

            Tela_Layout_Email.Exibir_Sem_Tela_Busca(Tela_Raiz, Tela_Em_Si, False, False, True, True, Ambiente.Estilo_Borda_Fundo_Modulos.Cadastro)

            ' Opens the layout that the controller currently points to.
            Tela_Layout_Email.Editar_Layout(Enumerador.Tipo_Tela_Email.Financeiro, Controlador.Ordem_Layout_Email)

            'Fechou a tela de layout
            AddHandler Tela_Layout_Email.B_Voltar.Click, Sub(s, r)
                                                             Call New UiCallback(Sub()
                                                                                     'Pede o foco para o componente atual
                                                                                     Lista_Layout_Email.Focus()

                                                                                 End Sub).Invoke()
                                                         End Sub

            'Recebe o evento do Gravar
            AddHandler Tela_Layout_Email.Gravar_Layout, Sub(Layout As Configuracoes_Email_Layout, Tela_Filha As Boolean)

                                                            ' Editing can save under another Ordem, so the
                                                            ' controller is updated with whatever the editor
                                                            ' returns.
                                                            Controlador.Ordem_Layout_Email = Layout.Ordem

                                                            Call New UiCallback(Sub()
                                                                                    'Pede o foco para o componente atual
                                                                                    Lista_Layout_Email.Focus()

                                                                                End Sub).Invoke()
                                                        End Sub

        End If

        'Fechou a tela
        AddHandler Tela_Layout_Email.Fechou_Tela, Sub()

                                                      ' Runs however the editor closes, returning focus to
                                                      ' the layout list.
                                                      Lista_Layout_Email.Focus()

                                                  End Sub

    End Sub

    ''' <summary>
    ''' Follows the same pattern as the layout button for the e-mail server configuration: 0 creates
    ''' a server, any other value edits it, and a save writes its Ordem back.
    ''' </summary>
    Private Sub B_Adicionar_Servidor_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Configuracao.Click

        Dim Tela_Servidor_Email As New Tela_Configuracoes_Email

        'Adiciona uma linha na tela de criação de servidor de email
        Tela_Servidor_Email.Controlador.Nova_Linha()

        ' Nova_Linha has already run at this point, so it happens in both branches, including
        ' editing.
        If Controlador.Ordem_Configuracao_Email = 0 Then

            'Novo Servidor de Email

            Tela_Servidor_Email.Exibir_Sem_Tela_Busca(Tela_Raiz, Tela_Em_Si, True, False, True, True, Ambiente.Estilo_Borda_Fundo_Modulos.Cadastro)

            'Fechou a tela de Servidor
            AddHandler Tela_Servidor_Email.B_Voltar.Click, Sub(s, r)
                                                               Call New UiCallback(Sub()
                                                                                       'Pede o foco para o componente atual
                                                                                       Lista_Configuracoes_Email.Focus()

                                                                                   End Sub).Invoke()
                                                           End Sub

            'Recebe o evento do Gravar
            AddHandler Tela_Servidor_Email.Gravar_Servidor, Sub(Servidor As Configuracoes_Email)

                                                                ' The new server's Ordem becomes the controller's
                                                                ' e-mail configuration.
                                                                Controlador.Ordem_Configuracao_Email = Servidor.Ordem

                                                                Call New UiCallback(Sub()
                                                                                        'Pede o foco para o componente atual
                                                                                        Lista_Configuracoes_Email.Focus()

                                                                                    End Sub).Invoke()
                                                            End Sub

        Else

            'Editar Servidor de Email

            Tela_Servidor_Email.Exibir_Sem_Tela_Busca(Tela_Raiz, Tela_Em_Si, False, False, True, True, Ambiente.Estilo_Borda_Fundo_Modulos.Cadastro)

            ' Loads the server configuration that the controller currently points to.
            Tela_Servidor_Email.Editar(Controlador.Ordem_Configuracao_Email, True, 0, True)

            'Fechou a tela de Servidor
            AddHandler Tela_Servidor_Email.B_Voltar.Click, Sub(s, r)
                                                               Call New UiCallback(Sub()
                                                                                       'Pede o foco para o componente atual
                                                                                       Lista_Configuracoes_Email.Focus()

                                                                                   End Sub).Invoke()
                                                           End Sub

            'Recebe o evento do Gravar
            AddHandler Tela_Servidor_Email.Gravar_Servidor, Sub(Servidor As Configuracoes_Email)

                                                                ' The returned Ordem replaces the controller's
                                                                ' e-mail configuration even when editing.
                                                                Controlador.Ordem_Configuracao_Email = Servidor.Ordem

                                                                Call New UiCallback(Sub()
                                                                                        'Pede o foco para o componente atual
                                                                                        Lista_Configuracoes_Email.Focus()

                                                                                    End Sub).Invoke()
                                                            End Sub

        End If

        'Fechou a tela
        AddHandler Tela_Servidor_Email.Fechou_Tela, Sub()

                                                        ' Runs however the server screen closes, returning
                                                        ' focus to the configuration list.
                                                        Lista_Configuracoes_Email.Focus()

                                                    End Sub

    End Sub

    ''' <summary>
    ''' On every selection change the totals are recalculated from all the rows currently selected
    ''' in the grid.
    ''' </summary>
    Private Sub DataGrid_Titulos_Retirar_Protesto_SelectionChanged(sender As Object, e As Xceed.Wpf.DataGrid.DataGridSelectionChangedEventArgs) Handles DataGrid_Titulos_Retirar_Protesto.SelectionChanged

        Controlador.Atualizar_Valor_Contas_Selecionadas(DataGrid_Titulos_Retirar_Protesto.SelectedItems.Cast(Of View_Financeiro_Contas_Busca))

    End Sub

    Private Sub B_Buscar_Titulos_Click() Handles B_Buscar_Titulos.Click

        ' Move o Foco
        B_Buscar_Titulos.Focus()

        ' Shows the existing search screen again, keeping its filters, instead of building a new
        ' one.
        Inserir_Tela_Busca_Parcelas()

    End Sub

    Private Sub _Tela_Busca_Parcela_Cancelou_Pesquisa() Handles _Tela_Busca_Parcela.Cancelou_Pesquisa

        ' Cancelling hides the search screen and returns focus to the search button through the
        ' callback.
        Ocultar_Tela(_Tela_Busca_Parcela, 300, 0, True, Sub() B_Buscar_Titulos.Focus(), False, Nothing)

    End Sub

    ''' <summary>
    ''' Once the e-mail option is unchecked, validation errors on the layout and server lists no
    ''' longer apply, so both are cleared.
    ''' </summary>
    Private Sub Check_Enviar_Email_Unchecked(sender As Object, e As RoutedEventArgs) Handles Check_Enviar_Email.Unchecked

        'Limpa as mensagens de erro
        Lista_Layout_Email.Mensagem_Erro = ""
        Lista_Configuracoes_Email.Mensagem_Erro = ""

    End Sub

    Private Sub B_Ajuda_Retirar_Titulos_Protesto_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Retirar_Titulos_Protesto.MouseUp

        ' Kept between clicks so that at most one help popup is open at a time.
        Static _helpPopup As Ajuda_Retirar_Titulos_Protesto

        ' A new popup is created and shown only when none exists yet or the previous one has
        ' closed; a click while it is open does nothing.
        If _helpPopup Is Nothing OrElse _helpPopup.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _helpPopup = New Ajuda_Retirar_Titulos_Protesto
            _helpPopup.Mostrar(Me, B_Ajuda_Retirar_Titulos_Protesto, Nothing)
        End If

    End Sub

End Class
