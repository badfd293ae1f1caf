' Drives the movement screen's print actions: dispatch sheet, ticket, payment booklet and
' invoices, plus the trade shortcut. Each action first rejects a movement that is still unsaved
' and usually runs the shared Permitir_Impressao check before doing anything. When the shortcut
' screen is docked in this screen's root, dialogs and pop-up screens are hosted on the shortcut
' screen's root and content instead. Tickets and booklets end at
' Modulo_Relatorios.Imprimir_Relatorio_Paginado_v2, called inside the fade-in callback of a wait
' indicator. The layout comes either from the branch or operation settings or from a layout search
' screen whose selection event feeds the printing method. The ticket path stores its follow-up
' action in Acao_Apos_Ticket, which later handlers read.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Movimento.Telas
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Partial Public MustInherit Class MovementScreenBase
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements ITela_Movimento

#Region "Relatórios"

    ''' <summary>
    ''' Opens the dispatch sheet for the current movement, but only after the saved-movement and
    ''' print-permission checks pass; the sheet is then logged as an opened module screen.
    ''' </summary>
    Public Sub B_Folha_Despacho_MouseUP()
        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        If Not Permitir_Impressao() Then Exit Sub

        'Pegar a tela raiz que vai servir pra 'Ocultar' os botões laterais e pra retornar'.
        Dim Tela_Raiz_ = Me.Tela_Raiz
        Dim Tela_Em_Si_ = Me.Tela_Em_Si
        ' The shortcut screen takes over hosting only when it is actually a child of this screen's
        ' root, so the sheet opens over whichever screen the user is looking at.
        If Tela_Atalho IsNot Nothing AndAlso Tela_Raiz.Children.Contains(Tela_Atalho) Then
            Tela_Raiz_ = Tela_Atalho.Tela_Raiz
            Tela_Em_Si_ = Tela_Atalho.Tela_Em_Si
        End If

        ' The sheet is built from the row held by Controlador_Cli_For, not from the movement row
        ' itself.
        Dim View_Movimento = Controlador_Movimento.Controlador_Cli_For.Linha

        Dim Tela_de_Despacho As New Tela_Folha_Despacho(View_Movimento)

        ' Configurar_Tela_Despacho runs before the sheet is shown, so any setup it does is in
        ' place when the sheet appears.
        Configurar_Tela_Despacho(Tela_de_Despacho)

        ' Setting Tela_Pai lets the sheet reach back to this screen after it opens.
        Tela_de_Despacho.Tela_Pai = Me

        Modulo_Animacoes.Exibir_Tela(Tela_de_Despacho,
                                     Tela_Raiz_, Tela_Em_Si_)

        Me.Grava_Log_V2(Util.Log.[Enum].Acao_INTERMEDIARIO.Abriu_Tela_do_modulo,
                        "Abriu Tela de Folha de Despacho", True, True)

    End Sub

    Protected Sub Atalhos_Troca_MouseUp() Handles Atalhos_Troca.MouseUp

        ' The trade shortcut is not offered from a screen that is already a Troca screen; clicking
        ' it there does nothing.
        If Me.Tipo_Tela <> Telas_Movimento.Troca Then

            Abrir_Tela_Atalhos_Troca()

        End If

    End Sub

    Public Sub B_Ticket_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ticket.MouseUp
        Chamar_Imprimir_Ticket()
    End Sub

    ''' <summary>
    ''' Chooses a ticket layout and prints it, refusing with a dialog when the movement is unsaved,
    ''' the user lacks permission, or the operation only allows a ticket once the financial side has
    ''' been made effective. The layout comes from the branch default, the operation's chosen model,
    ''' or a search screen, in that order of precedence.
    ''' </summary>
    Protected Overridable Sub Chamar_Imprimir_Ticket()

        Dim Ordem_Layout As Int32 = 0

        ' Assigned before any early exit so every refusal dialog, the selection handler and the
        ' window-close handler all use the same follow-up, which returns focus to the current
        ' tab's object.
        Acao_Apos_Ticket = AddressOf Retorna_Objeto_Foco_Aba_Atual
        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Retorna_Objeto_Foco_Aba_Atual(), False, Acao_Apos_Ticket)
            Exit Sub
        End If

        If Not Controlador_Movimento.Permissoes_Movimento.PODE_IMPRIMIR_TICKET("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para imprimir Ticket.") Then
            Exibir_Dialogo("Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para imprimir Ticket.", Retorna_Objeto_Foco_Aba_Atual(), False, Acao_Apos_Ticket)
            Exit Sub
        End If

        ' All three must hold to block: the operation issues tickets after effectivation, it moves
        ' money, and this movement's financial part is not yet effective. A movement whose
        ' operation does not move money is never blocked here.
        If Controlador_Movimento.Controlador_Operacoes.Linha.Ticket_Efetivado AndAlso Controlador_Movimento.Controlador_Operacoes.Linha.Movimenta_Dinheiro AndAlso Not Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Exibir_Dialogo("Atenção", "A operação está configurada para permitir a emissão do ticket após a efetivação.", Retorna_Objeto_Foco_Aba_Atual(), False, Acao_Apos_Ticket)
            Exit Sub
        End If

        ' Only outgoing movements go through Permitir_Impressao here; incoming movements skip that
        ' check for tickets.
        If Controlador_Movimento.Tipo_Operacao = Tipos_Operacao.Saida Then
            If Not Permitir_Impressao() Then
                Exit Sub
            End If
        End If

        Dim Usar_Layout_Padrao_Cadastro As Boolean = False

        ' Branch defaults win over the operation's own model. In both branches the flag is set, so
        ' a resolved order of 0 means a default was expected but none is configured.
        If Controlador_Movimento.Controlador_Operacoes.Linha.Padrao_Cadastro_Filiais_Ticket Then

            ' For an operation type that is neither Entrada nor Saida, Ordem_Layout stays 0 and
            ' the code below reports that no default layout is defined.
            Select Case Controlador_Movimento.Tipo_Operacao
                Case Tipos_Operacao.Entrada
                    Ordem_Layout = Ambiente.Filial_Atual.Instancia.Ordem_Layout_Impressao_Ticket_Entrada
                Case Tipos_Operacao.Saida
                    Ordem_Layout = Ambiente.Filial_Atual.Instancia.Ordem_Layout_Impressao_Ticket_Saida
            End Select

            Usar_Layout_Padrao_Cadastro = True

        ElseIf Controlador_Movimento.Controlador_Operacoes.Linha.Usar_Seguinte_Modelo_Ticket Then
            Ordem_Layout = Controlador_Movimento.Controlador_Operacoes.Linha.Ordem_Layout_Impressao_Ticket
            Usar_Layout_Padrao_Cadastro = True
        End If

        ' Example: an incoming movement whose branch entry layout order is 7 looks up the layout
        ' with Ordem 7 and prints it without showing the search screen.
        If Ordem_Layout <> 0 Then

            Using ctx = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)

                ' Only the first layout with that order is used; if several share it, which one
                ' comes back depends on the query.
                Dim Layout_Ticket As Layout_Impressao = (From Layout As Layout_Impressao In ctx.Set(Of Layout_Impressao)() Where Layout.Ordem = Ordem_Layout
                                 Select Layout).FirstOrDefault

                If Layout_Ticket Is Nothing Then
                    Exibir_Dialogo("Atenção", "Layout de ticket padrão não encontrado.")
                    Exit Sub
                End If

                ' The looked-up layout is wrapped in a one-item list and sent through the same
                ' handler a search selection uses, so printing, logging and the follow-up action
                ' are identical on both paths.
                Busca_Basico_Ticket_Selecionou_Entidade({Layout_Ticket}.ToList)

            End Using

        ElseIf Usar_Layout_Padrao_Cadastro Then
            Exibir_Dialogo("Atenção", "Nenhum layout de ticket padrão definido.")
            Exit Sub
        Else

            Dim Tela_Raiz_ = Me.Tela_Raiz
            Dim Tela_Em_Si_ = Me.Tela_Em_Si

            ' Margins for the search screen: 250,150 normally, 150,50 when hosted by the shortcut
            ' screen.
            Dim Tamanho_Tela As New Thickness(250, 150, 250, 150)

            ' The control handed to the search screen is the product search box, replaced by the
            ' shortcut screen's ticket button when that screen is the host.
            Dim ProdSer As Control = Me._UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ

            If Tela_Atalho IsNot Nothing AndAlso Tela_Raiz.Children.Contains(Tela_Atalho) Then
                Tela_Raiz_ = Tela_Atalho.Tela_Raiz
                Tela_Em_Si_ = Tela_Atalho.Tela_Em_Si

                ProdSer = Tela_Atalho.B_Ticket
                Tamanho_Tela = New Thickness(150, 50, 150, 50)
            End If

            ' The search lists only layouts whose Tipo_Layout equals the code read from
            ' Recibo_PIMACO, showing name, order and format columns.
            Dim tipo_Layout As String = Ex_Enumeradores.Ler_Codigo(Layout_Configuravel.Enum_Tipos_Layout.Recibo_PIMACO)

            Dim Busca = New Tela_Busca_Basicos(Of Layout_Impressao, Layout_Impressao)(Tela_Raiz_,
                                                                                     Tela_Em_Si_,
                                                                                     "Layouts de Tickets - Busca",
                                                                                     ProdSer,
                                                                                     Nothing,
                                                                                     "",
                                                                                     Nothing,
                                                                                     Function(F) F.Tipo_Layout = tipo_Layout,
                                                                                     {"Nome", "Ordem", "Formato_Layout"},
                                                                                     "",
                                                                                     {"Nome"},
                                                                                     Nothing,
                                                                                     Tamanho_Tela,
                                                                                     Nothing,
                                                                                     False,
                                                                                     False,
                                                                                     Nothing,
                                                                                     Nothing,
                                                                                     Ambiente.Estilo_Borda_Fundo_Modulos.Padrao,
                                                                                     0,
                                                                                     True,
                                                                                     True,
                                                                                     True,
                                                                                     "",
                                                                                     Nothing,
                                                                                     S9DbContext.Modelo_Base.Padrao,
                                                                                     Nothing)

            ' Picking a layout prints it through the shared handler; closing the window runs
            ' InvokeAfterTicketAction.
            AddHandler Busca.Selecionou_Entidade, AddressOf Busca_Basico_Ticket_Selecionou_Entidade
            AddHandler Busca.Fechou_Janela, AddressOf InvokeAfterTicketAction

        End If

    End Sub

    ''' <summary>
    ''' Interface entry point routes to the same overridable method the ticket button uses, so both
    ''' go through identical checks.
    ''' </summary>
    Private Sub Ticket() Implements ITela_Movimento.Ticket
        Me.Chamar_Imprimir_Ticket()
    End Sub

    ''' <summary>
    ''' Prints the first selected layout, writes both log records and then runs the stored follow-up
    ''' action.
    ''' </summary>
    Protected Sub Busca_Basico_Ticket_Selecionou_Entidade(Entidades_Selecionadas As List(Of Layout_Impressao))

        ' A null list returns without running the follow-up, whereas an empty list skips printing
        ' but still runs it.
        If Entidades_Selecionadas Is Nothing Then Exit Sub

        Dim Linha As Layout_Impressao = Entidades_Selecionadas.FirstOrDefault

        If Not Linha Is Nothing Then
            ' A layout whose Formato_Layout is "M" passes True as Ticket_Matricial; any other
            ' value passes False.
            Impressao_Ticket_Customizada(Linha.Ordem, Linha.Formato_Layout = "M",
                                         Acao_Apos_Ticket)

            Grava_Log("Imprimiu Ticket " & Linha.Nome,
                      Funcoes_Util_Dados.Tipo_Log.Detalhado)

            Grava_Log_V2(Util.Log.[Enum].Acao_INTERMEDIARIO.Imprimiu, "Imprimiu Ticket " & Linha.Nome, True, True)

        End If

        ' Runs whether or not a layout was printed, as long as the list was not null.
        If Acao_Apos_Ticket IsNot Nothing Then
            Acao_Apos_Ticket()
        End If

    End Sub

    ''' <summary>
    ''' Resolves the printer from this computer's default ticket printer, asking the user when none
    ''' is set, then prints the movement report for the given layout order behind a wait indicator.
    ''' </summary>
    Protected Async Sub Impressao_Ticket_Customizada(Ordem_Layout As Int32, Optional Ticket_Matricial As Boolean = False, Optional Callback As Dialogo.CallBack_Opcional = Nothing)

        Dim Tipo_Relatorio As String = ""
        ' The report receives -1 as model and an empty report type, with the layout chosen only
        ' through Ordem_Layout.
        Dim Modelo_Impresso As Integer = -1
        Dim UC_Espera As New Espera_Circular
        Dim pasta_destino As String = Ambiente.Computador_Atual.Impressora_Padrao_Ticket

        If String.IsNullOrWhiteSpace(pasta_destino) Then
            pasta_destino = Relatorio.Mostrar_Tela_Selecionar_Impressora.Nome

            ' An empty choice from the printer selection screen ends the print before the wait
            ' indicator is shown.
            If String.IsNullOrWhiteSpace(pasta_destino) Then Exit Sub
        End If

        ' The report is printed in the callback given to the wait indicator's animation, where its
        ' errors are caught; the indicator is hidden once the report opened or failed.
        Modulo_Animacoes.Exibir_Tela(UC_Espera,
                                     Me.Tela_Raiz,
                                     Me.Tela_Em_Si,
                                     False, 300, 0, True,
                                     New Animacoes.Opacidade_CallBack(Sub()
                                                                          Try
                                                                              ' The movement row's Ordem picks which movement the
                                                                              ' report prints.
                                                                              Modulo_Relatorios.Imprimir_Relatorio_Paginado_v2(Tipos_Relatorio.Movimento,
                                                                                                                                Modelo_Impresso,
                                                                                                                                Tipo_Relatorio,
                                                                                                                                Ordem_Layout,
                                                                                                                                False, True,
                                                                                                                                pasta_destino,
                                                                                                                                True, Ordem_Movimento:=Controlador_Movimento.Linha.Ordem)
                                                                              ' The indicator is hidden on success and in each
                                                                              ' catch before any dialog, so it never stays on
                                                                              ' screen over an error.
                                                                              Modulo_Animacoes.Ocultar_Tela(UC_Espera, 300, 0, True)
                                                                          Catch ex As S9_Excecao.Excecoes.Validacao.Lista_Esta_Vazia
                                                                              Modulo_Animacoes.Ocultar_Tela(UC_Espera, 300, 0, True)
                                                                              Exibir_Dialogo("Atenção", ex.Message)
                                                                          Catch ex As Exception
                                                                              Modulo_Animacoes.Ocultar_Tela(UC_Espera, 300, 0, True)
                                                                              Exibir_Dialogo("Atenção", ex.Message, Retorna_Objeto_Foco_Aba_Atual())
                                                                          End Try
                                                                      End Sub))

    End Sub

    ''' <summary>
    ''' Interface entry point for the booklet, sharing the button's checks.
    ''' </summary>
    Public Sub Carne() Implements ITela_Movimento.Carne

        B_Carne_Customizado_MouseUp()

    End Sub

    ''' <summary>
    ''' Validates the movement before booklet printing and then opens the observations screen; the
    ''' actual layout search waits for that screen's confirmation.
    ''' </summary>
    Public Sub B_Carne_Customizado_MouseUp()

        Dim Tela_Raiz_ = Me.Tela_Raiz
        Dim Tela_Em_Si_ = Me.Tela_Em_Si

        Dim Elemento_Para_Ocultar As FrameworkElement = Me._UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ

        If Tela_Atalho IsNot Nothing AndAlso Tela_Raiz.Children.Contains(Tela_Atalho) Then
            Tela_Raiz_ = Tela_Atalho.Tela_Raiz
            Tela_Em_Si_ = Tela_Atalho.Tela_Em_Si

            Elemento_Para_Ocultar = Tela_Atalho.B_Carne
        End If

        ' These dialogs go through Dialogo.Exibir with the resolved host, so they appear over the
        ' shortcut screen when it is the host.
        If Controlador_Movimento.Linha_Nova Then
            Dialogo.Exibir(Tela_Raiz_, Tela_Em_Si_, "Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Elemento_Para_Ocultar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' A booklet needs the financial part made effective first, unlike the ticket, which checks
        ' this only for certain operations.
        If Not Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Dialogo.Exibir(Tela_Raiz_, Tela_Em_Si_, "Atenção", "Você deve primeiro efetivar o financeiro.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Elemento_Para_Ocultar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        If Not Permitir_Impressao() Then Exit Sub

        Try
            ' This check signals a refused print by throwing; its message is shown and the booklet
            ' flow stops.
            Classe_Financeiro_Contas_Manutencao_v2.Verificar_Quantidade_Impressoes_Boleto_Carne_Permitidas()

        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz_, Tela_Em_Si_, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Elemento_Para_Ocultar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub

        End Try

        ' A fresh observations control each time; because the field carries the Confirmou handler,
        ' reassigning it moves that handler to the new instance.
        Me._UC_Observacoes_Carne = New ObservacoesCarneControl()

        Modulo_Animacoes.Exibir_Tela(Me._UC_Observacoes_Carne,
                                             Tela_Raiz_,
                                             Tela_Em_Si_)

    End Sub

    ''' <summary>
    ''' After the observations are confirmed, opens a search limited to layouts whose type code
    ''' comes from Carne_PIMACO. This search is always hosted on this screen's own root, even when
    ''' the shortcut screen hosted the observations.
    ''' </summary>
    Private Sub Observacoes_Carne_Confirmou() Handles _UC_Observacoes_Carne.Confirmou

        Dim tipo_Layout As String = Ex_Enumeradores.Ler_Codigo(Layout_Configuravel.Enum_Tipos_Layout.Carne_PIMACO)

        Dim Busca = New Tela_Busca_Basicos(Of Layout_Impressao, Layout_Impressao)(Tela_Raiz,
                                                                                  Tela_Em_Si,
                                                                                 "Layouts de Carnês - Busca",
                                                                                 Me._UC_Observacoes_Carne.Text_Observacao_1,
                                                                                  Nothing,
                                                                                  "",
                                                                                  Nothing,
                                                                                  Function(F) F.Tipo_Layout = tipo_Layout,
                                                                                  {"Nome", "Ordem", "Formato_Layout"},
                                                                                  "",
                                                                                  {"Nome"},
                                                                                  Nothing,
                                                                                  New Thickness(300, 150, 300, 150),
                                                                                  Nothing,
                                                                                  False,
                                                                                  False,
                                                                                  Nothing,
                                                                                  Nothing,
                                                                                  Ambiente.Estilo_Borda_Fundo_Modulos.Padrao,
                                                                                  0,
                                                                                  True,
                                                                                  True,
                                                                                  True,
                                                                                  "",
                                                                                  Nothing,
                                                                                  S9DbContext.Modelo_Base.Padrao,
                                                                                  Nothing)

        ' Only selection is wired here; closing the search runs no follow-up, unlike the ticket
        ' search.
        AddHandler Busca.Selecionou_Entidade, AddressOf Busca_Basico_Carne_Selecionou_Entidade

    End Sub

    ''' <summary>
    ''' Prints the first selected booklet layout, with "M" in Formato_Layout setting the
    ''' Carne_Matricial flag; null or empty lists do nothing.
    ''' </summary>
    Private Sub Busca_Basico_Carne_Selecionou_Entidade(Entidades_Selecionadas As List(Of Layout_Impressao))

        If Entidades_Selecionadas Is Nothing Then Exit Sub

        Dim Linha As Layout_Impressao = Entidades_Selecionadas.FirstOrDefault

        If Not Linha Is Nothing Then

            ' No log record and no follow-up action are run for booklets, in contrast to tickets.
            Impressao_Carne_Customizada(Linha.Ordem, Linha.Formato_Layout = "M")
        End If

    End Sub

    ''' <summary>
    ''' Prints the financial movement report for the booklet, limited to the account kinds in
    ''' Tipos_Conta, on this computer's default booklet printer or one the user chooses.
    ''' </summary>
    Private Sub Impressao_Carne_Customizada(Ordem_Layout As Int32, Optional Carne_Matricial As Boolean = False)

        Dim Tipo_Relatorio As String = Ex_Enumeradores.Ler_Codigo(Financeiro.Pagar_Receber.Saida)
        ' The booklet prints one copy per account of the booklet kinds the sale's settlement made.
        Dim Tipos_Conta As List(Of String) = Classe_Financeiro_Contas_Filtros_v2.Codigos_Carne()
        Dim Modelo_Impresso As String = S9_Ambiente.Ambiente.Computador_Atual.Impressora_Padrao_Carnes
        Dim UC_Espera = New Espera_Circular

        If String.IsNullOrWhiteSpace(Modelo_Impresso) Then
            Modelo_Impresso = Relatorio.Mostrar_Tela_Selecionar_Impressora().Nome

            ' Cancelling the printer choice stops printing before any wait indicator appears.
            If String.IsNullOrWhiteSpace(Modelo_Impresso) Then Exit Sub
        End If
        ' The errors of the printing are raised in the fade-in callback, so they are caught there.
        Modulo_Animacoes.Exibir_Tela(UC_Espera,
                                     Me.Tela_Raiz,
                                     Me.Tela_Em_Si,
                                     False, 300, 0, True,
                                     New Animacoes.Opacidade_CallBack(Sub()
                                                                          Try
                                                                              ' The printer name is passed in the Modelo_Impresso
                                                                              ' position, and the booklet flag and movement order
                                                                              ' go along with it.
                                                                              Modulo_Relatorios.Imprimir_Relatorio_Paginado_v2(Tipos_Relatorio.Tipo_Movimento_Financeiro,
                                                                                                                                Modelo_Impresso,
                                                                                                                                "",
                                                                                                                                Ordem_Layout,
                                                                                                                                False, True, Carne_Matricial, Ordem_Movimento:=Controlador_Movimento.Linha.Ordem,
                                                                                                                                Tipos_Conta:=Tipos_Conta)
                                                                              Modulo_Animacoes.Ocultar_Tela(UC_Espera, 300, 0, True)
                                                                          Catch ex As S9_Excecao.Excecoes.Validacao.Lista_Esta_Vazia
                                                                              Modulo_Animacoes.Ocultar_Tela(UC_Espera, 300, 0, True)
                                                                              Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção",
                                                                                              "Não é possível realizar a impressão. Selecione um movimento que contenha carnês.",
                                                                                              Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
                                                                          Catch ex As Exception
                                                                              Modulo_Animacoes.Ocultar_Tela(UC_Espera, 300, 0, True)
                                                                              Exibir_Dialogo("Atenção", ex.Message, Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
                                                                          End Try
                                                                      End Sub))
    End Sub

    ''' <summary>
    ''' Interface entry point for invoices, sharing the button's checks.
    ''' </summary>
    Public Sub Fatura() Implements ITela_Movimento.Fatura

        B_Imprimir_Faturas_MouseUp()

    End Sub

    ''' <summary>
    ''' Invoices need a saved movement and print permission; the invoicing itself is left to
    ''' Emitir_Faturas.
    ''' </summary>
    Public Sub B_Imprimir_Faturas_MouseUp()

        If Controlador_Movimento.Linha_Nova Then
            ' The refusal dialog receives Acao_Apos_Ticket as its callback, so the invoice path
            ' depends on that field holding the value the ticket path last assigned.
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Retorna_Objeto_Foco_Aba_Atual(), False, Acao_Apos_Ticket)
            Exit Sub
        End If
        If Not Permitir_Impressao() Then Exit Sub
        Emitir_Faturas()

    End Sub

#End Region


End Class
