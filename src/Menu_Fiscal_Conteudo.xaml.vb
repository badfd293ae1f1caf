' Shows the fiscal menu and, on a click, runs the matching printer reading or docks the matching
' report screen, but only once the fiscal printer (ECF) state allows it. The click handler picks
' the item. It then passes either a background action (through Executar_Na_Impressora and the
' Task-returning Menu_Fiscal_Executar_Com_ECF) or a screen factory (through
' Menu_Fiscal_Exibir_Tela_Com_ECF and the Action overload) to the same gate. That gate reads
' shared state from Ambiente.Fiscal.Geral and Impressora_Fiscal.Instancia. A current fiscal state
' listed by the caller lets the work through at once; otherwise the printer must be connected,
' answering and free.
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Funcoes
Partial Public Class Menu_Fiscal_Conteudo
    Inherits UserControl

    ''' <summary>
    ''' When the printer is not free, {0} receives
    ''' Impressora_Fiscal.Instancia.Estado_Impressora_Valor, so the message shows the printer's
    ''' current condition.
    ''' </summary>
    Private Const MENSAGEM_ERRO_NAO_PODE_EMITIR_CUPOM As String = "Função não disponível quando: '{0}'."

    ''' <summary>
    ''' Set once in the constructor. Its Tela_Raiz, Tela_Em_Si and Menu_Principal are read when
    ''' report screens are built and docked, and when Sintegra or SPED errors are shown.
    ''' </summary>
    Private _Tela_Pai As ITela_Pai_Menu_Fiscal

    ''' <summary>
    ''' Callers must pass a non-null parent, because the handlers below dereference it without a
    ''' check.
    ''' </summary>
    Public Sub New(Tela_Pai As ITela_Pai_Menu_Fiscal)

        InitializeComponent()

        ' Adiciona qualquer inicialização após a chamada InitializeComponent().

        _Tela_Pai = Tela_Pai

    End Sub

    ''' <summary>
    ''' Select Case True compares by reference (Is) against the named menu items, so only those
    ''' exact objects match. A click resolving to anything else matches no case, and the handler
    ''' only marks the event handled.
    ''' </summary>
    Private Async Sub MenuFiscal_Click(sender As Object, e As RoutedEventArgs)

        ' The Menu hears the click of the item container that shows a line (TextBlock): the line is that container's item.
        Dim Linha_Clicada As Object = Menu_Item.ItemContainerGenerator.ItemFromContainer(CType(e.OriginalSource, DependencyObject))

        Select Case True

            ' Items that make the printer print (LX, parameters) run on a background thread
            ' through Executar_Na_Impressora. Passing EMITINDO_LX means that while the fiscal
            ' state is EMITINDO_LX, the reading skips the printer checks.
            Case Linha_Clicada Is Menu_Fiscal_LX

                Await Executar_Na_Impressora(AddressOf Classe_Fiscal_Menu_Fiscal.Leitura_X, Enumerador.Estados.EMITINDO_LX)

            Case Linha_Clicada Is Menu_Fiscal_LMF
                ' The factory lambda delays construction until the gate passes, so a blocked click
                ' never builds the screen. EMITINDO_RZ is the state that always lets the screen
                ' through.
                Menu_Fiscal_Exibir_Tela_Com_ECF(Function() New UC_Fiscal_Rel_LMF(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si), Enumerador.Estados.EMITINDO_RZ)

            Case Linha_Clicada Is Menu_Fiscal_Espelho_MFD
                Menu_Fiscal_Exibir_Tela_Com_ECF(Function() New UC_Fiscal_Rel_Espelho_MFD(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si), Enumerador.Estados.EMITINDO_RZ)

            Case Linha_Clicada Is Menu_Fiscal_Registros_PAF_ECF
                ' From the fiscal menu the registers are of this computer's printer, so its selector is hidden.
                Menu_Fiscal_Exibir_Tela_Com_ECF(Function() New UC_Fiscal_Registros_PAF(True), Enumerador.Estados.EMITINDO_RZ)

            Case Linha_Clicada Is Menu_Fiscal_Arq_MF
                ' The three file items share UC_Fiscal_Rel_Arq_MF and differ only in Tipo_Geracao.
                ' MF and MFD are read by COO range, and the AC item reads MF by year.
                Menu_Fiscal_Exibir_Tela_Com_ECF(Function() New UC_Fiscal_Rel_Arq_MF(New UC_Fiscal_Rel_Arq_MF.Tipo_Geracao With {.Titulo = "Arquivo MF",
                                                                                                                               .Borda_Externa = Ambiente.Estilo_Borda_Fundo_Modulos.Superior_Direita_Esquerda,
                                                                                                                               .Arquivo = Enumerador.Fiscal_Tipo_Leitura_MF.MF,
                                                                                                                               .Tipo_Intervalo = Enumerador.Fiscal_Intervalo_Geracao_Arquivos.COO}), Enumerador.Estados.EMITINDO_RZ)

            Case Linha_Clicada Is Menu_Fiscal_Arq_MFD
                Menu_Fiscal_Exibir_Tela_Com_ECF(Function() New UC_Fiscal_Rel_Arq_MF(New UC_Fiscal_Rel_Arq_MF.Tipo_Geracao With {.Titulo = "Arquivo MFD",
                                                                                                                               .Borda_Externa = Ambiente.Estilo_Borda_Fundo_Modulos.Superior_Direita_Esquerda,
                                                                                                                               .Arquivo = Enumerador.Fiscal_Tipo_Leitura_MF.MFD,
                                                                                                                               .Tipo_Intervalo = Enumerador.Fiscal_Intervalo_Geracao_Arquivos.COO}), Enumerador.Estados.EMITINDO_RZ)

            Case Linha_Clicada Is Menu_Fiscal_Arq_AC
                Menu_Fiscal_Exibir_Tela_Com_ECF(Function() New UC_Fiscal_Rel_Arq_MF(New UC_Fiscal_Rel_Arq_MF.Tipo_Geracao With {.Titulo = "Arq. AC 17/04",
                                                                                                                               .Borda_Externa = Ambiente.Estilo_Borda_Fundo_Modulos.Superior_Direita_Esquerda,
                                                                                                                               .Arquivo = Enumerador.Fiscal_Tipo_Leitura_MF.MF,
                                                                                                                               .Tipo_Intervalo = Enumerador.Fiscal_Intervalo_Geracao_Arquivos.Ano}), Enumerador.Estados.EMITINDO_RZ)


            Case Linha_Clicada Is Menu_Fiscal_Identificacao_PAF_ECF
                ' No states are passed, so the ParamArray arrives as an empty array, liberado is
                ' False, and identification always goes through the full checks.
                Await Executar_Na_Impressora(AddressOf Classe_Fiscal_Menu_Fiscal.Identificacao_PAF_ECF)


            Case Linha_Clicada Is Menu_Fiscal_Parametros_Config
                Await Executar_Na_Impressora(AddressOf Classe_Fiscal_Menu_Fiscal.Parametros_Config, Enumerador.Estados.EMITINDO_LX)

        End Select

        ' Stops the routed Click from bubbling to outer handlers, even when no case matched.
        e.Handled = True

    End Sub

    ''' <summary>
    ''' Runs a function the printer carries out (a reading, a report it prints) under the printer checks
    ''' (Menu_Fiscal_Executar_Com_ECF); its failure is shown, as the menu's readings do.
    ''' </summary>
    Private Async Function Executar_Na_Impressora(Funcao As Action, ParamArray Liberado_Sempre_Para_Estados() As Enumerador.Estados) As Tasks.Task
        ' Task.Run moves the Action onto the thread pool so the UI stays responsive. An exception
        ' thrown inside Funcao is rethrown at the Await and reaches the Catch. Refusals from the
        ' gate are dialogs, not exceptions, so they never get here.
        Try
            Await Menu_Fiscal_Executar_Com_ECF(Function() Tasks.Task.Run(Funcao), Liberado_Sempre_Para_Estados)
        Catch ex As Exception
            Dialogo_Modal.Mostrar("Menu Fiscal", ex.Message, Nothing, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Pequeno)
        End Try
    End Function

    Private Sub Menu_Fiscal_Exibir_Tela_Com_ECF(Of Tela_Tipo As {JaltaRioTela_Acoplavel, New})()

        ' Delegates to the factory overload with no states, so the gate receives an empty array
        ' and never bypasses its checks.
        Menu_Fiscal_Exibir_Tela_Com_ECF(Of Tela_Tipo)(Function() As Tela_Tipo
                                                          Return New Tela_Tipo
                                                      End Function)

    End Sub

    ''' <summary>
    ''' The Sub lambda can only bind to the Action overload, so the screen is built, configured and
    ''' docked synchronously on the calling thread. Ignorar_Miniatura and Configurar are applied
    ''' before Acoplar, so the screen is fully set up when it is docked.
    ''' </summary>
    Private Sub Menu_Fiscal_Exibir_Tela_Com_ECF(Of Tela_Tipo As JaltaRioTela_Acoplavel)(Inicializar As Func(Of Tela_Tipo), ParamArray Liberado_Sempre_Para_Estados() As Enumerador.Estados)

        Menu_Fiscal_Executar_Com_ECF(Sub()
                                         With Inicializar.Invoke()
                                             .Ignorar_Miniatura = True
                                             .Configurar(_Tela_Pai.Menu_Principal,
                                                         _Tela_Pai.Menu_Principal.Cadastros,
                                                         "",
                                                         True)

                                             .Acoplar()
                                         End With
                                     End Sub,
                                     Liberado_Sempre_Para_Estados)

    End Sub

    ''' <summary>
    ''' liberado is True only when the list is non-empty and the code of one listed state, read with
    ''' Ler_Codigo and turned into a string, equals Instancia.Estado. Example: with {EMITINDO_LX}
    ''' and Estado equal to that code, Any is True, Not gives False, the If picks 1, and liberado is
    ''' True. With an empty list, Any is False, Not gives True, the If picks 0, and liberado is
    ''' False.
    ''' </summary>
    Private Async Function Menu_Fiscal_Executar_Com_ECF(Executar As Func(Of Tasks.Task), ParamArray Liberado_Sempre_Para_Estados() As Enumerador.Estados) As Tasks.Task
        'Todas as telas devem ser abertas de maneira assíncrona pois realiza comando via ecf.

        Dim liberado As Boolean = If(Liberado_Sempre_Para_Estados Is Nothing OrElse Not Liberado_Sempre_Para_Estados.Any(Function(E) CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(E)) = Ambiente.Fiscal.Geral.Instancia.Estado), 0, 1)

        ' The bypass needs both a connected printer (not Somente_Cadastro) and a listed state. It
        ' skips even the Livre test below.
        If (Not Ambiente.Fiscal.Geral.Instancia.Somente_Cadastro) AndAlso liberado Then
            Await Executar.Invoke()
            Return

        End If

        ' With Ignorar_Verificacoes set, the no-ECF and no-communication messages are skipped, but
        ' the Livre test below still decides.
        If Not Ambiente.Fiscal.Geral.Ignorar_Verificacoes Then

            If Ambiente.Fiscal.Geral.Instancia.Somente_Cadastro Then

                Dialogo_Modal.Mostrar("Menu Fiscal", "Esta função não está disponível porque não há um ECF conectado.", Nothing, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Pequeno)

                Return

            ElseIf Impressora_Fiscal.Instancia.Estado_Impressora = Enumerador.Fiscal_Estado_ECF.Sem_Resposta Then

                Dialogo_Modal.Mostrar("Menu Fiscal", "Esta função não está disponível porque o ECF está sem comunicação.", Nothing, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Pequeno)

                Return

            End If

        End If

        ' Only Livre runs the work. Any other printer state, including Sem_Resposta when checks
        ' are ignored, shows the Atenção message filled with the state's value.
        If Impressora_Fiscal.Instancia.Estado_Impressora = Enumerador.Fiscal_Estado_ECF.Livre Then

            Await Executar.Invoke()
            Return

        Else

            Dialogo_Modal.Mostrar("Atenção",
                                  String.Format(MENSAGEM_ERRO_NAO_PODE_EMITIR_CUPOM, Impressora_Fiscal.Instancia.Estado_Impressora_Valor),
                                  Nothing,
                                  Nothing,
                                  Nothing,
                                  False,
                                  "OK", Tamanhos_Dialogo_Modal.Pequeno)

            Return

        End If

    End Function
    ''' <summary>
    ''' Mirrors the Task overload step for step but invokes the Action synchronously and returns
    ''' nothing to await. Any change to the gate's rules has to be made in both overloads.
    ''' </summary>
    Private Sub Menu_Fiscal_Executar_Com_ECF(Executar As Action, ParamArray Liberado_Sempre_Para_Estados() As Enumerador.Estados)

        Dim liberado As Boolean = If(Liberado_Sempre_Para_Estados Is Nothing OrElse Not Liberado_Sempre_Para_Estados.Any(Function(E) CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(E)) = Ambiente.Fiscal.Geral.Instancia.Estado), 0, 1)

        If (Not Ambiente.Fiscal.Geral.Instancia.Somente_Cadastro) AndAlso liberado Then
            Executar.Invoke()
            Return

        End If

        If Not Ambiente.Fiscal.Geral.Ignorar_Verificacoes Then

            If Ambiente.Fiscal.Geral.Instancia.Somente_Cadastro Then

                Dialogo_Modal.Mostrar("Menu Fiscal", "Esta função não está disponível porque não há um ECF conectado.", Nothing, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Pequeno)

                Return

            ElseIf Impressora_Fiscal.Instancia.Estado_Impressora = Enumerador.Fiscal_Estado_ECF.Sem_Resposta Then

                Dialogo_Modal.Mostrar("Menu Fiscal", "Esta função não está disponível porque o ECF está sem comunicação.", Nothing, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Pequeno)

                Return

            End If

        End If

        If Impressora_Fiscal.Instancia.Estado_Impressora = Enumerador.Fiscal_Estado_ECF.Livre Then

            Executar.Invoke()

        Else

            Dialogo_Modal.Mostrar("Atenção",
                                  String.Format(MENSAGEM_ERRO_NAO_PODE_EMITIR_CUPOM, Impressora_Fiscal.Instancia.Estado_Impressora_Valor),
                                  Nothing,
                                  Nothing,
                                  Nothing,
                                  False,
                                  "OK", Tamanhos_Dialogo_Modal.Pequeno)

        End If

    End Sub

    ''' <summary>
    ''' Errors from the Sintegra call are caught and shown through Dialogo.Exibir on the parent's
    ''' root and screen, rather than through Dialogo_Modal as the menu readings are.
    ''' </summary>
    Private Sub Chamar_Sintegra()
        Try
            Classe_Fiscal_Menu_Fiscal.Chamar_Sintegra()
        Catch ex As Exception
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz,
                           _Tela_Pai.Tela_Em_Si,
                           "Atenção",
                           ex.Message,
                           Nothing,
                           Nothing,
                           False,
                           "",
                           Tamanhos_Dialogo_Modal.Pequeno,
                           Nothing,
                           Nothing,
                           Nothing,
                           "",
                           TextAlignment.Center,
                           False,
                           True,
                           False)
        End Try
    End Sub

    ''' <summary>
    ''' Same handling as Chamar_Sintegra, applied to the SPED Fiscal call.
    ''' </summary>
    Private Sub Chamar_Sped_Fiscal()
        Try
            Classe_Fiscal_Menu_Fiscal.Chamar_Sped_Fiscal()
        Catch ex As Exception
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz,
                           _Tela_Pai.Tela_Em_Si,
                           "Atenção",
                           ex.Message,
                           Nothing,
                           Nothing,
                           False,
                           "",
                           Tamanhos_Dialogo_Modal.Pequeno,
                           Nothing,
                           Nothing,
                           Nothing,
                           "",
                           TextAlignment.Center,
                           False,
                           True,
                           False)
        End Try
    End Sub

    ''' <summary>
    ''' The Static array is built on the first call, at Loaded after InitializeComponent has created
    ''' the named controls, and is kept per instance for later FocusableChanged events. Each control
    ''' copies Focusable and takes its negation as IsTabStop: Focusable True gives IsTabStop False,
    ''' and Focusable False gives IsTabStop True.
    ''' </summary>
    Private Sub Definir_Menu_Focavel() Handles Me.Loaded, Me.FocusableChanged

        Static _focusableControls As Control() = {Menu,
                                                  Menu_Item,
                                                  Menu_Header}

        For Each I As Control In _focusableControls

            I.Focusable = Focusable
            I.IsTabStop = Not Focusable
        Next

    End Sub
End Class
