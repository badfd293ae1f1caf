' Screen actions of a sales or purchase movement for its fiscal documents: loading a movement,
' asking for customer data before an action continues, opening a popup for a listed fiscal
' document, and opening the NF-e send, query and complementary-note screens. Nearly every action
' first checks that the movement has been read or saved (Linha_Nova false), then checks settings
' or document state, then shows a screen on the root grids and writes an operational log entry.
' The shared state is the movement controller, whose fiscal-document controller is refreshed with
' Pesquisar before NF-e decisions. Per-model popup fields and the overridable hooks let derived
' screens add NF-e checks and post-send work.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports S9_Classe_Dados.Util
Imports S9_Classe_Dados
Imports _
    S9_Classe_Dados.Util.S9_Simplificador_Codigo.Classes.Excecoes
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Ambiente.Serializador
Imports System.Runtime.CompilerServices
Imports System.Xml.Serialization
Imports JaltaRioControls
Imports S9_Ambiente
Imports JaltaRio_Funcoes

Partial Public MustInherit Class MovementScreenBase
    Inherits JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged, ITela_Edicao_Local, ITela_Movimento, ITela_Pai_Menu_Fiscal

    ''' <summary>
    ''' Screens are hosted on this screen's own grids unless the shortcut screen is currently a
    ''' child of Tela_Raiz, in which case the shortcut's grids are used so the new screen opens over
    ''' it.
    ''' </summary>
    Public Sub B_Ticket_PDF_Email_MouseUp()
        If Me.Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        Dim _Grid_Tela_Raiz_Principal As Grid = Tela_Raiz
        Dim _Grid_Tela_Em_Si_Principal As Grid = Tela_Em_Si

        If Tela_Atalho IsNot Nothing AndAlso Tela_Raiz.Children.Contains(Tela_Atalho) Then
            _Grid_Tela_Raiz_Principal = Tela_Atalho.Tela_Raiz
            _Grid_Tela_Em_Si_Principal = Tela_Atalho.Tela_Em_Si
        End If
        Dim _Tela As New UC_Movimento_Enviar_Email_Ticket_PDF(Me)

        Modulo_Animacoes.Exibir_Tela(_Tela, _Grid_Tela_Raiz_Principal, _Grid_Tela_Em_Si_Principal, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        Grava_Log_V2(Log.Enum.Acao_INTERMEDIARIO.Operacionais, "Abriu Tela de Enviar Ticket Email", True, True)
    End Sub

    ''' <summary>
    ''' Looks up a property named Verificador_Saidas_Em_Aberto on the main window by reflection and
    ''' asks it to refresh its value; nothing happens while fiscal execution is running, when the
    ''' window has no such property, or when the property is null.
    ''' </summary>
    Private Sub Atualiza_Saidas_Em_Aberto()
        If Ambiente.Fiscal.Geral.Executando_Fiscal Then
            Exit Sub
        End If

        Dim _Propriedade As Reflection.PropertyInfo = Application.Current.MainWindow.GetType().GetProperty("Verificador_Saidas_Em_Aberto")

        If _Propriedade IsNot Nothing Then
            Dim _Verificador As Verificador_Saidas_Em_Aberto = _Propriedade.GetValue(Application.Current.MainWindow)

            If _Verificador IsNot Nothing Then
                _Verificador.Atualiza_Valor()
            End If
        End If
    End Sub


#Region "Controlador "

    Public Async Sub Selecionar(Ordem As Integer) Implements ITela_Movimento.Selecionar
        ' The movement of the key is read into the controller; its changed flag is cleared only when it was read.
        Dim U1 As Resultado_Acao = Await _Controlador_Movimento.Seleciona_Linha(Ordem)
        If U1.Resultado Then
            _Controlador_Movimento.Movimento_Alterado = False
            ' The effect tabs show the state of the movement read, as when it is opened by its number (Editar).
            Atualiza_Status_Aba_Estoque_Efetivado()
        End If

        ' This runs whether or not the read succeeded, as long as the controller is not left on a
        ' new row.
        If Not Me.Controlador_Movimento.Linha_Nova Then
            Me.Atualiza_Saidas_Em_Aberto()
        End If
    End Sub

    ''' <summary>
    ''' Runs Callback at once when no customer data is needed; otherwise Callback only runs when the
    ''' counter-customer screen or the customer/supplier screen is closed, according to
    ''' Cliente_Balcao on the current customer row.
    ''' </summary>
    Public Sub Chamar_Tela_Dados_Cliente_Se_Necessario(Callback As Action)
        If Me.Verificar_Dados_Cliente Then
            If Me.Controlador_Movimento.Controlador_Cli_For.Linha.Cliente_Balcao Then
                Me.Edita_Cli_Balcao(Callback)

            Else
                Me.Edita_Cli_For(Callback)
            End If

        Else
            Callback.Invoke
        End If

    End Sub

    ''' <summary>
    ''' When a data screen is shown, the callback is wrapped in a Sub and its Task is not awaited,
    ''' so the returned Task completes as soon as the screen is opened, before the callback has run;
    ''' only the direct path awaits the callback.
    ''' </summary>
    Public Async Function Chamar_Tela_Dados_Cliente_Se_Necessario(Callback As Func(Of Task)) As Task
        If Me.Verificar_Dados_Cliente Then
            If Me.Controlador_Movimento.Controlador_Cli_For.Linha.Cliente_Balcao Then
                Me.Edita_Cli_Balcao(Sub() Callback.Invoke())

            Else
                Me.Edita_Cli_For(Sub() Callback.Invoke())
            End If

        Else
            Await Callback.Invoke()
        End If

    End Function

    ''' <summary>
    ''' The parameterless overload moves focus to the initial product/service field when the screen
    ''' closes.
    ''' </summary>
    Protected Sub Edita_Cli_Balcao()
        Edita_Cli_Balcao(AddressOf FocusProductServiceInitial)
    End Sub

    Protected Sub Edita_Cli_Balcao(Callback As Action)
        ' Campo CPF/CNPJ obrigatório em caso de saída por manifesto

        Dim _Tela As ClientDataControl
        Dim _Campo As ClientDataControl.Campos = ClientDataControl.Campos.Nenhum
        ' The operation type string is read into Operacao_Saida; the match decides which fields
        ' the screen makes required.
        Dim _Operacao_Saida As Enumerador.Operacao_Saida = Ex_Enumeradores.Ler_Item(Of Enumerador.Operacao_Saida, String)(Me.Controlador_Movimento.Linha.Tipo_Operacao, False)

        Select Case _Operacao_Saida
            Case Enumerador.Operacao_Saida.Saida_MANIFESTO, Enumerador.Operacao_Saida.Saida_DEVCMP
                _Campo = ClientDataControl.Campos.Nome Or ClientDataControl.Campos.Documento
            ' Example: with Nao_Importar_PV_Valor_Maior on, a limit of 1000 and a summed final
            ' price of 1500, only the document is required; at 1000 or below, or with the flag
            ' off, nothing is required.
            Case Enumerador.Operacao_Saida.Saida_PV
                If Ambiente.Filial_Atual.Instancia.Nao_Importar_PV_Valor_Maior AndAlso
                Me.Controlador_Movimento.Linha.Preco_Final_Somado > Ambiente.Filial_Atual.Instancia.Nao_Importar_PV_Valor Then
                    _Campo = ClientDataControl.Campos.Documento
                End If

        End Select

        _Tela = New ClientDataControl(Me, _Campo, Me._Exibir_Endereco_Completo_Dados_Cliente_Balcao)
        ' The callback is tied to the screen's close event, so it runs after the user leaves the
        ' screen.
        AddHandler _Tela.Fechou_Tela, Sub()

                                          Callback.Invoke
                                      End Sub
        Modulo_Animacoes.Exibir_Tela(_Tela, Me.Tela_Raiz, Me.Tela_Em_Si)

        Grava_Log_V2(Log.Enum.Acao_INTERMEDIARIO.Operacionais, "Abriu tela de Editar cliente balcão", True, True)
    End Sub


    ''' <summary>
    ''' Decides whether customer data must be asked for; each rule requires an empty customer
    ''' document except the manifest/return rule, which also accepts a missing name.
    ''' </summary>
    Protected Function Verificar_Dados_Cliente() As Boolean
        Dim _Operacao_Saida As Enumerador.Operacao_Saida = Ex_Enumeradores.Ler_Item(Of Enumerador.Operacao_Saida, String)(Me.Controlador_Movimento.Linha.Tipo_Operacao, False)

        ' Under fiscal execution a PV asks only when the PV client setting is on or the summed
        ' price is above the branch's PV limit; otherwise it returns False at once and the later
        ' rules are never reached.
        If Ambiente.Fiscal.Geral.Executando_Fiscal AndAlso
           _Operacao_Saida = Enumerador.Operacao_Saida.Saida_PV Then

            If Me.Controlador_Movimento.Configuracoes_Movimento.MOSTRAR_TELA_CLIENTE_PV OrElse (Ambiente.Filial_Atual.Instancia.Nao_Importar_PV_Valor_Maior AndAlso Me.Controlador_Movimento.Linha.Preco_Final_Somado > Ambiente.Filial_Atual.Instancia.Nao_Importar_PV_Valor) Then
                Return String.IsNullOrWhiteSpace(Me.Controlador_Movimento.Linha.NFCE_Cupom_Documento_Cliente)
            End If
            Return False

        End If

        ' Manifest and return operations ask unless both customer document and customer name are
        ' filled, regardless of settings.
        If {Enumerador.Operacao_Saida.Saida_MANIFESTO, Enumerador.Operacao_Saida.Saida_DEVCMP}.Contains(_Operacao_Saida) Then
            If Not String.IsNullOrWhiteSpace(Me.Controlador_Movimento.Linha.NFCE_Cupom_Documento_Cliente) AndAlso Not String.IsNullOrWhiteSpace(Me.Controlador_Movimento.Linha.NFCE_Cupom_Nome_Cliente) Then
                Return False
            End If
            Return True
        End If

        ' Any other operation, including a PV outside fiscal execution, asks only when
        ' MOSTRAR_TELA_CLIENTE is on and no document is filled.
        Return Me.Controlador_Movimento.Configuracoes_Movimento.MOSTRAR_TELA_CLIENTE AndAlso String.IsNullOrWhiteSpace(Me.Controlador_Movimento.Linha.NFCE_Cupom_Documento_Cliente)
    End Function


#End Region

#Region "Documentos_Fiscais "

    ''' <summary>
    ''' Clicks inside a list item are walked up the visual tree to their ListBoxItem; its
    ''' DataContext is taken as the fiscal document and its model code picks the popup, with
    ''' unmatched codes going to the generic popup.
    ''' </summary>
    Private Sub Listbox_Documentos_Fiscais_Selecionou_Modelo(sender As Object, e As RoutedEventArgs)
        If Not TypeOf e.OriginalSource Is FrameworkElement Then
            Exit Sub
        End If

        Dim _Item_Lista As ListBoxItem = Arvore_Visual.Localiza_Visual_Parent(Of ListBoxItem)(TryCast(e.OriginalSource, FrameworkElement), Nothing)

        If _Item_Lista IsNot Nothing Then
            Dim _Documento As Movimento_Documentos_Fiscais = _Item_Lista.DataContext
            Dim _Modelo As String = _Documento.Modelo

            Select Case _Modelo
                Case "55"
                    Abre_Popoup_NFe(_Documento)
                Case "59"
                    Abre_Popup_CFe_SAT(_Documento)
                Case "65"
                    Abre_Popoup_NFce(_Documento)
                Case "2D"
                    Abre_Popoup_CF(_Documento)
                Case "02"
                    Abre_Popoup_M2(_Documento)
                Case Else
                    Abre_Popup_Outros(_Documento)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' One popup instance is kept per document kind; each opener replaces its instance only when
    ''' none exists or it is closed, so a click while that kind's popup is open is ignored even for
    ''' another document.
    ''' </summary>
    Private _popupNFe As UC_Movimento_Popup_NFe
    Private _popupNFCe As UC_Movimento_Popup_NFCe
    Private _popupCf As UC_Movimento_Popup_CF
    Private _popupNm2 As UC_Movimento_Popup_NM2
    Private _popupOthers As UC_Movimento_Popup_Outros
    Private _popupCFeSAT As UC_Movimento_Popup_CFe_SAT

    ''' <summary>The CF-e (model 59) of the SAT: the popup shows the document it is given as its data.</summary>
    Private Sub Abre_Popup_CFe_SAT(Documento_Fiscal As Movimento_Documentos_Fiscais)
        If _popupCFeSAT Is Nothing OrElse _popupCFeSAT.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _popupCFeSAT = New UC_Movimento_Popup_CFe_SAT With {.DataContext = Documento_Fiscal}
            _popupCFeSAT.Mostrar(Me, Listbox_Documentos_Fiscais, Nothing)
        End If
    End Sub
    Private Sub Abre_Popoup_NFe(Documento_Fiscal As Movimento_Documentos_Fiscais)
        If _popupNFe Is Nothing OrElse _popupNFe.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _popupNFe = New UC_Movimento_Popup_NFe(Documento_Fiscal)
            _popupNFe.Mostrar(Me, Listbox_Documentos_Fiscais, Nothing)
        End If
    End Sub

    Private Sub Abre_Popoup_NFce(Documento_Fiscal As Movimento_Documentos_Fiscais)
        If _popupNFCe Is Nothing OrElse _popupNFCe.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _popupNFCe = New UC_Movimento_Popup_NFCe(Documento_Fiscal)
            _popupNFCe.Mostrar(Me, Listbox_Documentos_Fiscais, Nothing)
        End If
    End Sub
    Private Sub Abre_Popoup_CF(Documento_Fiscal As Movimento_Documentos_Fiscais)
        If _popupCf Is Nothing OrElse _popupCf.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _popupCf = New UC_Movimento_Popup_CF(Documento_Fiscal)
            _popupCf.Mostrar(Me, Listbox_Documentos_Fiscais, Nothing)
        End If
    End Sub

    Private Sub Abre_Popoup_M2(Documento_Fiscal As Movimento_Documentos_Fiscais)
        If _popupNm2 Is Nothing OrElse _popupNm2.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _popupNm2 = New UC_Movimento_Popup_NM2(Documento_Fiscal)
            _popupNm2.Mostrar(Me, Listbox_Documentos_Fiscais, Nothing)
        End If
    End Sub

    Private Sub Abre_Popup_Outros(Documento_Fiscal As Movimento_Documentos_Fiscais)
        If _popupOthers Is Nothing OrElse _popupOthers.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _popupOthers = New UC_Movimento_Popup_Outros(Documento_Fiscal)
            _popupOthers.Mostrar(Me, Listbox_Documentos_Fiscais, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The dialog is queued on the screen's dispatcher, so it is shown on the screen thread
    ''' whatever thread raised the controller's event.
    ''' </summary>
    Private Sub NFe_Ocorreu_Erro(ex As Exception) Handles _Controlador_Movimento.NFe_Ocorreu_Erro
        Dispatcher.BeginInvoke(
            Sub()
                Exibir_Dialogo("Atenção", ex.Message)
            End Sub)
    End Sub

#End Region

#Region "Nota Complementar "
    Private Sub B_NFe_Complementar_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_NFe_Complementar.MouseUp
        ' Checks run in order: Corporate license, saved movement, online database, an NF-e of
        ' model 55 that is not of type T, then authorization state and the user's permission; the
        ' first failure shows its message and stops.
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Exibir_Dialogo("Atenção", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        If Me.Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida & ".", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        If Ambiente.Banco_Dados.Base_OffLine Then
            Exibir_Dialogo("Atenção", "Não será possível enviar NF-e Complementar quando estiver em modo offline.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        If Not Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("55") OrElse Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Tipo_Documento = "T" Then
            Exibir_Dialogo("Atenção", "Não foi emitida NF-e para esta " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        ' The complementary note needs an authorization protocol, no denial protocol and no
        ' cancellation on the model 55 summary.
        If String.IsNullOrEmpty(Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Protocolo_Autorizacao) OrElse
           Not String.IsNullOrEmpty(Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Protocolo_Denegado) OrElse
            (Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Documento_Cancelado) Then
            Exibir_Dialogo("Atenção", "A opção de nota fiscal complementar está disponível apenas para sequências com NF-e autorizada.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        Else
            ' The permission call receives the same text that is then shown in the dialog when it
            ' returns False.
            If Not Controlador_Movimento.Permissoes_Movimento.PODE_ACESSAR_NFE_COMPLEMENTAR("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para acessar a tela de NF-e Complementar.") Then
                Exibir_Dialogo("Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para acessar a tela de NF-e Complementar.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
                Exit Sub
            End If

            Dim _tela As New Tela_NFe_Complementar(Me.Controlador_Movimento, Me.Retorna_Objeto_Foco_Aba_Atual)
            Modulo_Animacoes.Exibir_Tela(_tela, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
            Grava_Log_V2(Log.Enum.Acao_INTERMEDIARIO.Operacionais, "Abriu tela de NFe Complementar", True, True)
        End If
    End Sub
#End Region

#Region "NFE "


    ''' <summary>
    ''' These hooks are empty here; B_NFe_MouseUp calls the first two inside its Try, so an override
    ''' that throws cancels the send and its message is shown.
    ''' </summary>
    Protected Overridable Sub Verificar_Configuracoes_NFe()

    End Sub

    Protected Overridable Sub Verificar_Permissao_Enviar_NFe()

    End Sub
    Protected Overridable Sub Verificar_Permissao_Cancelar_NFe()

    End Sub

    Public Sub Chamar_Enviar_NFe() Implements ITela_Movimento.Enviar_NFe
        B_NFe_MouseUp()
    End Sub

    Public Sub B_NFe_MouseUp() Handles B_NFe.MouseUp
        If Me.Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida & ".", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        ' In offline mode only movements that still carry offline changes may send an NF-e.
        If Ambiente.Banco_Dados.Base_OffLine AndAlso Not Me.Controlador_Movimento.Linha.Alteracoes_Offline Then
            Exibir_Dialogo("Atenção", "Essa " & Me.Controlador_Movimento.Entrada_Saida & " já foi sincronizada para a base online, não será possível enviar a NF-e.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        Dim _Mensagem As String

        Try
            Verificar_Configuracoes_NFe()
            Verificar_Permissao_Enviar_NFe()

            ' Item validation returns a map of item to error; any entry shows the item error
            ' screen and stops before the fiscal documents are queried.
            Dim _Erros As Dictionary(Of Movimento_Item, Exception) = Me.Controlador_Movimento.Controlador_Itens.Validar_Itens()

            If _Erros IsNot Nothing AndAlso _Erros.Count > 0 Then
                UC_Movimento_Erro_Item_Nao_Importado.Exibir(_Erros, Me.Tela_Raiz, Me.Tela_Em_Si, "Itens incorretos", Me.Retorna_Objeto_Foco_Aba_Atual)
                Exit Sub
            End If

            Dim _Permite_Envio As Boolean = False
            ' The message defaults to the authorized case and is shown only when sending is not
            ' allowed.
            _Mensagem = "NFe já foi autorizada."

            ' Refreshes the fiscal documents from the database for this movement's order before
            ' the model 55 checks read them.
            Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Me.Controlador_Movimento.Linha.Ordem)

            If Not Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("55") Then
                _Permite_Envio = True
            End If

            ' And binds tighter than Or and neither short-circuits, so sending is allowed when the
            ' access key is empty, or when a key exists but both the authorization and denial
            ' protocols are empty; a summary with a key and either protocol keeps sending blocked.
            If Not _Permite_Envio AndAlso (Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Chave_Acesso = "" Or Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Chave_Acesso <> "" And Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Protocolo_Autorizacao = "" And Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Protocolo_Denegado = "") Then
                _Permite_Envio = True
            End If

            If Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("55") AndAlso Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Exportada Then
                ' Answering Não blocks sending; answering Sim keeps the decision above, so an
                ' exported note already authorized still shows the authorized message.
                If Dialogo_Modal.Mostrar("Atenção", "Esta NFe foi exportada para ser enviada por um programa externo." & vbNewLine & "Se você já enviou por outro software NÃO deve continuar" & vbNewLine & "Deseja continuar?", B_NFe, {"Sim", "Não"}, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Normal) = "Não" Then
                    _Permite_Envio = False
                    _Mensagem = "Essa NFe foi exportada."
                End If
            End If

            If _Permite_Envio Then
                Enviar_NFe()
                Exit Sub
            End If

            Exibir_Dialogo("Atenção", _Mensagem, Nothing, False, Nothing)


        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, Nothing, False, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the NF-e controller's message and error list so the send screen starts without the
    ''' previous attempt's output, and refocuses the active tab when it closes.
    ''' </summary>
    Private Sub Enviar_NFe()
        Dim _Grid_Tela_Raiz_Principal As Grid = Me.Tela_Raiz
        Dim _Grid_Tela_Em_Si_Principal As Grid = Me.Tela_Em_Si

        If Tela_Atalho IsNot Nothing AndAlso _
             Tela_Raiz.Children.Contains(Tela_Atalho) Then

            _Grid_Tela_Raiz_Principal = Tela_Atalho.Tela_Raiz
            _Grid_Tela_Em_Si_Principal = Tela_Atalho.Tela_Em_Si
        End If

        Dim _Tela_Envio_NFe As Tela_Enviar_NFe = Instancia_Tela_Enviar_NFe(_Grid_Tela_Raiz_Principal, _Grid_Tela_Em_Si_Principal)
        _Tela_Envio_NFe.Controlador = Me.Controlador_Movimento.Controlador_Movimento_NFe


        Me.Controlador_Movimento.Controlador_Movimento_NFe.Mensagem = String.Empty
        Me.Controlador_Movimento.Controlador_Movimento_NFe.Lista_Erros.Clear()

        AddHandler _Tela_Envio_NFe.Fechou_tela, AddressOf FocusActiveTabIfAvailable

        ' With a null NF-e row the null-conditional yields Nothing and the log text ends without a
        ' number.
        Grava_Log_V2(Log.Enum.Acao_INTERMEDIARIO.Operacionais, "Enviou NFe. Número: " & Me.Controlador_Movimento.Controlador_Movimento_NFe.Linha?.Numero, True, True)

        ' When the operation asks for the NF screen, the observations screen is shown before the
        ' send screen.
        If Me.Controlador_Movimento.Controlador_Operacoes.Linha.Mostrar_Tela_NF Then
            Me.Exibir_Tela_Observacoes(Me.Controlador_Movimento)
        End If

        Modulo_Animacoes.Exibir_Tela(_Tela_Envio_NFe, _Grid_Tela_Raiz_Principal, _Grid_Tela_Em_Si_Principal)

    End Sub

    ''' <summary>
    ''' Runs only when the send screen has Situacao 1, is not in interactive change mode, the note
    ''' was authorized and the send was not flagged with an error.
    ''' </summary>
    Private Async Sub Validar_Envio_Automatico_Apos_Autorizar_NFe_NFCe(Identificacao As Enumerador.Movimento.Identificacao_Documento, Container_Raiz As Grid, Tela_Envio As Tela_Enviar_NFe)
        If Not Tela_Envio.Situacao = 1 OrElse
            Tela_Envio.Mudanca_Tela_Interativo OrElse
            Me.Controlador_Movimento.Controlador_Movimento_NFe.Nota_Enviada_Com_Erro = True OrElse
            Not Tela_Envio.Nota_Autorizada Then
            Exit Sub
        End If

        Await Task.Delay(1000)

        Dim Contador As Integer = 0

        ' On the first pass Contador is 0, so when the operation shows the NF screen and the
        ' document is an NF-e the method leaves without saving; otherwise the loop waits 15 more
        ' seconds, 16 seconds in all after the first delay.
        Do Until Contador = 15
            If Me.Controlador_Movimento.Controlador_Operacoes.Linha.Mostrar_Tela_NF AndAlso Identificacao = Enumerador.Movimento.Identificacao_Documento.NFe AndAlso Contador < 14 Then
                Exit Sub
            Else
                Await Task.Delay(1000)
                Contador += 1
            End If
        Loop


        ' No post-send work or save is done when Denegado_Cancelado is 2 or 5.
        If {"2", "5"}.Contains(Me.Controlador_Movimento.Controlador_Movimento_NFe.Linha.Denegado_Cancelado) Then
            Exit Sub
        End If

        ' The post-send hook is awaited before saving; Gravar reports failure through the returned
        ' object, whose message is shown.
        Dim _Retorno As New Classe_Retorno
        Await Me.Funcoes_Pos_Envio_NFe()
        Me.Controlador_Movimento.Gravar(_Retorno, True)

        If _Retorno.Houve_Erro Then
            Exibir_Dialogo("Atenção", _Retorno.Mensagem_Erro)
        End If
    End Sub

    Protected Sub Exibir_Tela_Observacoes(Controlador_Movimento As Classe_Movimento)
        Modulo_Movimento_Saida.Exibir_Tela_Observacoes(Me, Controlador_Movimento)
    End Sub

    ''' <summary>
    ''' Empty here; derived screens override it to run work after an NF-e is authorized, before the
    ''' movement is saved.
    ''' </summary>
    Protected Overridable Async Function Funcoes_Pos_Envio_NFe() As Task

    End Function

#End Region

    Private Sub B_NFe_Consultar_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_NFe_Consultar.MouseUp
        If Me.Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Me.Controlador_Movimento.Entrada_Saida & ".", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        ' The branch's emission type is checked before any query, so FS-DA contingency blocks the
        ' query even if a note exists.
        If Ambiente.Filial_Atual.Instancia.NFe_Tipo_Emissao = Enumerador.Movimento.NFe.NFe_Tipo_Emissao.Contigencia_FS_DA Then
            Exibir_Dialogo("Atenção", "Não é possível consultar uma NF-e em Contigência FS-DA.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        Try
            ' Fiscal documents are refreshed first so the model 55 test and the exported flag
            ' reflect the database.
            Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Me.Controlador_Movimento.Linha.Ordem)

            If Not Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("55") OrElse Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Tipo_Documento = "T" Then
                Exibir_Dialogo("Atenção", "NFe não emitida.", Nothing, False, Nothing)
                Exit Sub
            Else
                ' Exported notes only get a warning and no query screen is opened or logged.
                If Controlador_Movimento.Controlador_Documentos_Fiscais.Linha.Exportada Then
                    Dialogo_Modal.Mostrar("Atenção", "Esta NFe foi exportada para ser enviada por um programa externo e não deve ser alterada pelo Shop Control." & vbNewLine & "Essa operação deve ser feita pelo programa externo que enviou essa Nota.", B_NFe, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Normal)
                Else
                    Dim _tela As New Tela_Consult_NFe(Me.Tela_Raiz, Me.Tela_Em_Si, Enumerador.Movimento.Identificacao_Documento.NFe)
                    _tela.Controlador = Me.Controlador_Movimento.Controlador_Movimento_NFe

                    Modulo_Animacoes.Exibir_Tela(_tela, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, AddressOf QueryReceiptAuthorizationDefault, Nothing, True, Nothing)

                    Grava_Log_V2(Log.Enum.Acao_INTERMEDIARIO.Operacionais, "Buscou NFe. Número: " & Me.Controlador_Movimento.Controlador_Movimento_NFe.Linha?.Numero, True, True)
                End If

            End If
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, Nothing, False, Nothing)
        End Try
    End Sub

End Class
