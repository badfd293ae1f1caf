' Menu handlers for the sale (saída) movement screen: copying a saved movement, turning a quote
' into a sale, transfer files, cash-register bleed (sangria) and day close, item import, and NF-e
' sending. Nearly every handler first checks the current row in Controlador_Movimento.Linha, the
' offline flag, the logged cash register or a user permission. On the first failed check it shows
' a message through Exibir_Dialogo and returns. If every check passes, it lays a child screen over
' Tela_Raiz/Tela_Em_Si with Modulo_Animacoes.Exibir_Tela, or it calls the controller directly.
' Selection screens report back only through their Concluiu_Troca event, and NF-e errors come back
' through the controller's NFe_Ocorreu_Erro event.
Imports S9_Funcoes
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports DocumentFormat.OpenXml
Imports JaltaRioControls
Imports System.ComponentModel
Imports System.Printing
Imports Xceed.Wpf.DataGrid
Imports GrapeCity.ActiveReports
Imports System.Windows.Markup
Imports System.Windows
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classes
Imports S9_Classe_Dados

Partial Public Class Tela_Movimento_Layout_Saida_Mercado
    Inherits JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged
    Implements ITela_Edicao_Local
    Implements ITela_Movimento
    Implements ITela_Pai_Menu_Fiscal
    Implements ITEF_Envio_Nota
    Implements IComponentConnector

#Region "Construtor"


#End Region

#Region "Implementação Interface"

#End Region

#Region "Variáveis"


#End Region

#Region "Propriedades"


#End Region

#Region "Checagem inicial ambiente"


#End Region

#Region "Desenvolvedor / Funcional / Programador"
#End Region

#Region "Carga dados"
#End Region

#Region "Mostrar tela"

#End Region

#Region "Visibilidade e habilitações"

#End Region

#Region "Inclusão movimentações específicas"

#End Region

#Region " Carga Itens"

#End Region

#Region "Carga dados"

#End Region

#Region "Controles"


#End Region

#Region "Pesquisar"

#End Region

#Region "Retorno Pesquisar"

#End Region

#Region "Novo"

#End Region

#Region "Gravação"
#End Region

#Region "Gravação Efetiva"
#End Region

#Region "Validação"

#End Region

#Region "Validações específicas"


#End Region

#Region "Exclusão"
#End Region


#Region "Buscas específicas"
#End Region

#Region "Help"
#End Region

#Region "Descarga de movimentos"
#End Region

#Region "Tela itens"
#End Region

#Region "Pesquisa códigos rápido"
#End Region

#Region "Tela de transmissão"

#End Region

#Region "Tela de formas de pagamento"

#End Region

#Region " Controle de login de funções"

#End Region

#Region "Atualizar quantidade e valor itens"

#End Region

#Region "FRM Impresso"

#End Region

#Region "Fiscal"

#End Region

#Region "Loja"

#End Region

#Region "Configurações Retaguarda"
#End Region

#Region "Configurar saida Loja"
#End Region
#Region "Sistema"

#End Region

#Region "Tecla atalho - Tela principal"
#End Region

#Region " Troca de Operação "

    ''' <summary> Botão troca de operação na aba Venda</summary>
    Private Sub B_Copia_Saida_Click(sender As Object, e As RoutedEventArgs) Handles B_Copia_Saida.MouseUp
        ' The copy is refused unless Habilita_Corporate is on, and the standard message from
        ' Ambiente.Sistema is shown instead.
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Exibir_Dialogo("Atenção", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If
        ' Only four operation types can be copied: 0 (sale), 14 (customer return), 3 (launch) and
        ' 16 (coupon). Each is compared through Ex_Enumeradores.Ler_Codigo, so the row's stored
        ' code is matched against the enum's code. A quote (type 9), for example, falls into this
        ' branch and is refused here; quotes use the two buttons below.
        If Controlador_Movimento.Linha.Tipo_Operacao <> Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Tipo_0_Saida) AndAlso
           Controlador_Movimento.Linha.Tipo_Operacao <> Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Tipo_14_Saida_Devolucao_Cliente) AndAlso
           Controlador_Movimento.Linha.Tipo_Operacao <> Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Tipo_3_Saida_Lancamento) AndAlso
           Controlador_Movimento.Linha.Tipo_Operacao <> Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Tipo_16_Saida_Cupom) Then

            Exibir_Dialogo("Atenção", "Este movimento não pode ser copiado.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        ' Ordem is 0 while the movement has no saved record, so there is nothing to copy from yet.
        If Controlador_Movimento.Linha.Ordem = 0 Then
            Exibir_Dialogo("Atenção", "Esta saída ainda não foi gravada.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        ' The keep-quote button below builds this same screen with False as the second argument.
        Dim Tela_Copia_Saida As New UC_Movimento_Troca_Operacao_Saida(Me, True)
        ' Only this path sets Validar_Mesma_Operacao to False; the keep-quote path leaves the
        ' screen's own value.
        Tela_Copia_Saida.Validar_Mesma_Operacao = False
        ' The back button is shown so the user can leave the choice screen without picking an
        ' operation.
        Visibilidade.SetVisibilidade_Atual(Tela_Copia_Saida.B_Voltar, Visibility.Visible)

        ' The subscription is made before the screen is shown, so a finished choice reaches
        ' OnOperacaoSelected. Each click builds a new screen, so each instance carries one
        ' subscription.
        AddHandler Tela_Copia_Saida.Concluiu_Troca, AddressOf OnOperacaoSelected

        ' The choice screen is laid over this screen's root, and control returns here only through
        ' the Concluiu_Troca event.
        Modulo_Animacoes.Exibir_Tela(Tela_Copia_Saida, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

#End Region

#Region " Transforma Orçamento "

    ''' <summary>Botão Transformar orçamento em nota clicado.</summary>
    Private Sub B_Transforma_Orcamento_Saida_MouseUp(sender As Object, e As RoutedEventArgs) Handles Transforma_Orcamento_Saida.MouseUp
        ' Only a movement of type 9 (quote) can be transformed; every other type stops here.
        If Controlador_Movimento.Linha.Tipo_Operacao <> Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Tipo_9_Saida_Orcamento) Then
            Exibir_Dialogo("Atenção", "Este movimento não é um orçamento.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        ' A quote that was never saved has Ordem 0 and no stored items to build the sale from.
        If Controlador_Movimento.Linha.Ordem = 0 Then
            Exibir_Dialogo("Atenção", "Este orçamento ainda não foi gravado.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        ' The permission call receives the refusal text, and when it returns False the same text
        ' is shown here before leaving.
        If Not Controlador_Movimento_Tela_Saida.Permissoes_Movimento.VENDAS_PODE_TRANSFORMAR_ORCAMENTO_VENDA("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para transformar orçamento em venda.") Then
            Exibir_Dialogo("Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para transformar orçamento em venda.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        ' A dedicated transform screen is used rather than the generic operation-change screen.
        Dim Tela_Copia_Saida = New UC_Movimento_Troca_Operacao_Saida_Transforma_Orcamento(Me)

        ' When the choice is finished, OnTransformaOrcamentoSelected receives it.
        AddHandler Tela_Copia_Saida.Concluiu_Troca, AddressOf OnTransformaOrcamentoSelected

        Modulo_Animacoes.Exibir_Tela(Tela_Copia_Saida, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    ''' <summary>Executa a transformação de um orçamento.</summary>
    Private Async Sub Executa_Transforma_Orcamento_Saida(ByVal Operacao As Operacoes)
        'Limpar número do documento Venda em Aguardando (A Transformar Orçamento em Aguardando)
        If Operacao.Orcamento_Muda_Saldo = Finalizadoras.Ag_Aguardando Then
            ' This runs before the copy, so the sale made in waiting state carries no
            ' document number. Documento_Lancar_Nota is copied from the field just cleared, so
            ' both end up empty.
            Controlador_Movimento.Linha.Documento = ""
            Controlador_Movimento.Linha.Documento_Lancar_Nota = Controlador_Movimento.Linha.Documento
        End If

        ' The sale is made from the quote as the sale screen does it (Copia_Saida).
        Await Copia_Saida(Operacao.Ordem)
    End Sub

#End Region

#Region " Mantem Orçamento/Cria Nova Venda "
    ''' <summary>Botão Mantem Orçamento Cria Nova Venda clicado.</summary>
    Private Sub Mantem_Orcamento_Cria_Venda_MouseUp(sender As Object, e As RoutedEventArgs) Handles Mantem_Orcamento_Cria_Venda.MouseUp
        ' The same two preconditions as the transform button apply: the movement must be a quote
        ' and it must be saved.
        If Controlador_Movimento.Linha.Tipo_Operacao <> Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Tipo_9_Saida_Orcamento) Then
            Exibir_Dialogo("Atenção", "Este movimento não é um orçamento.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        If Controlador_Movimento.Linha.Ordem = 0 Then
            Exibir_Dialogo("Atenção", "Este orçamento ainda não foi gravado.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        'Gera nova venda e mantem venda
        Dim Tela_Copia_Saida As New UC_Movimento_Troca_Operacao_Saida(Me, False)
        ' The reused operation-change screen gets the header "Nova Operação", because this path
        ' creates a new sale and keeps the quote.
        Tela_Copia_Saida.Cab_Nome.Text = "Nova Operação"
        Visibilidade.SetVisibilidade_Atual(Tela_Copia_Saida.B_Voltar, Visibility.Visible)

        ' The result goes to OnMantemOrcamentoCriaVendaSelected rather than to the copy or
        ' transform handlers.
        AddHandler Tela_Copia_Saida.Concluiu_Troca, AddressOf OnMantemOrcamentoCriaVendaSelected

        Modulo_Animacoes.Exibir_Tela(Tela_Copia_Saida, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    ''' <summary>Grava a nova venda mantendo o orçamento.</summary>
    Private Async Sub Executa_Mantem_Orcamento_Cria_Venda(ByVal Operacao As Operacoes)
        ' Unlike the transform path, the document number is not cleared here, so the saved quote
        ' keeps its own fields; Orcamento:=True keeps the quote and creates the sale from it.
        Await Copia_Saida(Operacao.Ordem, Orcamento:=True)
    End Sub

#End Region

#Region "Imagem"
#End Region

#Region "Efetiva parcial"
#End Region

#Region "Imprimir"
#End Region

#Region " Gerar arquivo de transferência "

    Private Sub Gerar_Arquivo_TransferenciaMouseUp(sender As Object, e As RoutedEventArgs) Handles Gerar_Arquivo_Transferencia.MouseUp
        ' Generating the transfer file is blocked while working on the offline database.
        If Ambiente.Banco_Dados.Base_OffLine Then
            Exibir_Dialogo("Atenção", "Não será possível gerar arquivo de transferência quando estiver em modo offline.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        ' A file can only be written for a saved movement; Entrada_Saida_Minusculo supplies the
        ' lowercase name of the movement kind for the message.
        If Controlador_Movimento.Linha.Ordem = 0 Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        ' The $ type character makes local a String.
        Dim local$

        ' Salva movimento em arquivo. ao selecionar arquivo, retorna objeto. se cancelar não retorna nada em resultado.
        Dim Salvar As New Microsoft.Win32.SaveFileDialog
        ' The dialog opens in the program's start-up folder and suggests a name built from
        ' Sequencia. For example, sequence 1234 gives StartUpPath\Transf1234.ts9.
        Salvar.InitialDirectory = Ambiente.Sistema.StartUpPath
        Salvar.FileName = Ambiente.Sistema.StartUpPath & "\Transf" & Controlador_Movimento.Linha.Sequencia & ".ts9"
        ' Only .ts9 files are offered in the dialog.
        Salvar.Filter = "Arquivo Transferência Shop9 (*.ts9) | *.ts9"
        ' ShowDialog returns a nullable Boolean, and a missing value is turned into False so it
        ' counts as a cancel.
        Dim resultado? As Boolean = Salvar.ShowDialog
        If Not resultado.HasValue Then resultado = False
        ' Only a confirmed dialog with a non-empty path reaches the controller; on cancel nothing
        ' is written.
        If resultado AndAlso Salvar.FileName <> String.Empty Then
            local = Salvar.FileName

            ' Building and writing the file's content is left to the sale controller, which
            ' receives only the chosen path.
            Controlador_Movimento_Tela_Saida.Gerar_Arquivo_Transferencia(local)
        End If
    End Sub

    Private Sub Importar_Itens_Transferencia_MouseUp(sender As Object, e As RoutedEventArgs) Handles Importar_Itens_Transferencia.MouseUp
        ' Importing items from a transfer is blocked in offline mode.
        If Ambiente.Banco_Dados.Base_OffLine Then
            Exibir_Dialogo("Atenção", "Não será possível importar produtos/serviços de transferência quando estiver em modo offline.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        ' A movement already posted to stock or to finance can't receive new items; either flag
        ' alone is enough to refuse.
        If Controlador_Movimento.Linha.Efetivado_Estoque OrElse Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Exibir_Dialogo("Atenção", "Esta saída já foi efetivada e não pode ser alterada.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        ' The permission text is passed to the check and shown again here when the check fails.
        If Not Controlador_Movimento_Tela_Saida.Permissoes_Movimento.VENDAS_PODE_IMPORTAR_PROD_SERV_TRANSFERENCIA("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para importar produtos/serviços de transferência.") Then
            Exibir_Dialogo("Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para importar produtos/serviços de transferência.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        ' The % type character makes cod_vendedor an Integer, starting at 0 (no salesperson).
        Dim cod_vendedor% = 0
        ' When VISUALIZAR_PROD_SERV_VENDEDOR1 is on, the salesperson comes from the current item
        ' row; otherwise it comes from the movement's first salesperson. Either way, the import
        ' needs a non-zero code.
        If Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_VENDEDOR1 Then
            cod_vendedor = Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor   'Vendedor do item
        Else
            cod_vendedor = Controlador_Movimento.Linha.Ordem_Vendedor1 'Vendedor do Movimento
        End If


        ' With no salesperson the import stops and focus is returned to B_Gravar.
        If cod_vendedor = 0 Then
            Dim msg$ = "É necessário informar o vendedor dos produtos. Favor verificar."
            Exibir_Dialogo("Atenção", msg, B_Gravar, False, Nothing)
            Exit Sub
        End If


        ' The confirmation dialog asks whether to go on. "Não" is the default answer, and "Sim"
        ' uses the delete button style to mark it as the risky choice.
        Dim Dialogo_Confirmacao As New Dialogo(Tela_Raiz,
                                   Tela_Em_Si,
                                   "Atenção",
                                   "Esta rotina importa os produtos de uma Transferência. Se a transferência já foi efetivada use uma operação que não altere o estoque. Deseja continuar?",
                                   {"Sim", "Não"},
                                   {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                   False,
                                   "Não",
                                   Tamanhos_Dialogo_Modal.Medio,
                                   Nothing,
                                   B_Gravar,
                                   False,
                                   "",
                                   True,
                                   False)

        ' Only a "Sim" answer runs Importar_Itens; "Não" does nothing, so the movement is left
        ' unchanged.
        AddHandler Dialogo_Confirmacao.Dialogo_Concluido, Sub(Dialogo_Origem As Dialogo, Resposta As Dialogo_Concluido_EventArgs)
                                                              If Resposta.Botao_Clicado = "Sim" Then
                                                                  Importar_Itens()
                                                              End If
                                                          End Sub
    End Sub

#End Region

#Region "Layout"
#End Region

#Region "Cor campos"
#End Region

#Region "Scanner"
#End Region

#Region " Importar itens "

#End Region

#Region "Funções finais de análise dos itens, contas a receber, pagar e centro de custos"
#End Region
#Region "Cupom"

    Private Sub B_Sangria_MouseUp() Handles Sangria.MouseUp
        Dim Tela As Tela_Caixa_Sangria_v2

        ' Ordem 0 on the current cash register means the user logged in without choosing one, so
        ' no bleed can be recorded.
        If Ambiente.Caixa_Atual.Ordem = 0 Then
            Dim objeto_foco = FocusManager.GetFocusedElement(Me)
            Exibir_Dialogo("Atenção", "Para usar a sangria, é necessário entrar no sistema informando um caixa.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        ' The bleed screen is opened with Tela_Saida as its origin and with the current branch and
        ' cash register.
        Tela = New Tela_Caixa_Sangria_v2(Enumerador.Financeiro.Tela_De_Origem.Tela_Saida,
                                                Ambiente.Filial_Atual.Instancia.Ordem,
                                                Ambiente.Caixa_Atual.Ordem)

        ' Unlike the overlays used elsewhere in this file, this screen is configured with the
        ' parent menu and the previous item and then docked with Acoplar.
        Tela.Configurar(Me.Menu_Pai, Item_Anterior, "Sangria do Caixa", False)
        Me.Menu_Pai.Acoplar(Tela)
    End Sub

    Private Sub B_Fechar_Dia_MouseUp() Handles Fechar_Dia.MouseUp
        Dim objeto_foco = FocusManager.GetFocusedElement(Me)
        Dim msg$

        ' Closing the day also needs a logged cash register.
        If Ambiente.Caixa_Atual.Ordem = 0 Then
            Exibir_Dialogo("Atenção", "Para usar a função fechar caixa precisa logar em um caixa.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        Dim foco_anterior As Object = objeto_foco
        msg = ""
        Try
            ' The screen is disabled while Fechar_Dia runs synchronously, so no other click can
            ' act mid-close. Both the success path and the Catch path re-enable it before showing
            ' their dialog.
            Me.Tela_Em_Si.IsEnabled = False
            Dim FD As New Classe_Movimento_Caixa_v2
            ' The close covers the current branch and cash register only.
            FD.Fechar_Dia(Ambiente.Filial_Atual.Instancia.Ordem, Ambiente.Caixa_Atual.Ordem)
            Me.Tela_Em_Si.IsEnabled = True
            Exibir_Dialogo("Gravado", "Fechamento de caixa realizado com sucesso.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
        Catch ex As Exception
            ' Any failure during the close is reported with the exception's own message.
            msg = ex.Message
            Me.Tela_Em_Si.IsEnabled = True
            Exibir_Dialogo("Atenção", msg, Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
        End Try
    End Sub

#End Region

#Region "Importador Xml/Nfe"
#End Region

#Region "Numeração de série"
    Private Sub Lancar_Lote_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Lancar_Lote.MouseUp

    End Sub

    Private Sub Lancar_Serie_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Lancar_Serie.MouseUp

    End Sub

#End Region

#Region "Busca Código de Produto Rápido"
#End Region

#Region "Importar Itens"
    Protected Sub B_Importar_Itens_Click() Handles B_Importar_Itens.MouseUp
        Try
            ' Any exception from Importar_Itens is caught here and its message is shown in a
            ' medium-sized modal built with Dialogo.Exibir.
            Importar_Itens()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz,
                           Tela_Em_Si,
                           "Atenção",
                           ex.Message,
                           Nothing,
                           Nothing,
                           False,
                           "",
                           Tamanhos_Dialogo_Modal.Medio,
                           Nothing,
                           Nothing,
                           Nothing,
                           "",
                           TextAlignment.Center,
                           False,
                           True,
                           False)
            Exit Sub
        End Try

    End Sub

#Region "Produtos serviços"
#End Region

#End Region

#Region "Menus Principais"
#End Region

#Region "Menu Print"
#End Region

#Region "Menu Exit"
#End Region

#Region "Tela Atalhos Troca"


    Private Sub Abrir_Tela_Atalhos_Troca()

        ' The shortcut screen is kept in _Tela_Atalhos_Troca, and its own B_Voltar is passed as
        ' the last argument to Exibir_Tela, unlike the other overlays in this file.
        _Tela_Atalhos_Troca = New Tela_Movimento_Atalho_Troca(Me, Retorna_Objeto_Foco_Aba_Atual(), True)
        Modulo_Animacoes.Exibir_Tela(_Tela_Atalhos_Troca, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, _Tela_Atalhos_Troca.B_Voltar)

    End Sub

#End Region

#Region "Help"
#End Region

#Region "Autorização NF-e Implementação Interface"

    Private Sub NFe_Ocorreu_Erro(ex As Exception) Handles _Controlador_Movimento.NFe_Ocorreu_Erro
        ' The handler queues its work on this screen's Dispatcher, so the dialog is built on the
        ' UI thread whichever thread raised the event.
        Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                  ' When Tratou_Erro_Exit_Sub is set, the error was
                                                  ' already handled; the flag is reset and nothing is
                                                  ' shown, so exactly one report is skipped per
                                                  ' setting.
                                                  If Controlador_Movimento.Controlador_Movimento_NFe.Tratou_Erro_Exit_Sub = True Then
                                                      Controlador_Movimento.Controlador_Movimento_NFe.Tratou_Erro_Exit_Sub = False
                                                      Exit Sub
                                                  End If
                                                  Dim _msg As String
#If DEBUG Then
                                                  Dim _stack As String
                                                  _msg = ex.Message
                                                  _stack = ex.StackTrace
                                                  S9_Classe_Dados.Util.Log.Escrever(ex)
#Else
                                                  _msg = ex.Message
                                                  S9_Classe_Dados.Util.Log.Escrever(ex)
#End If
                                                  Exibir_Dialogo("Atenção", _msg, Retorna_Objeto_Foco_Aba_Atual())
                                              End Sub))
    End Sub

    Private Sub B_NFe_Complementar_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_NFe_Complementar.MouseUp
        ' NF-e Complementar requires Habilita_Corporate, like the copy button.
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Exibir_Dialogo("Atenção", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        ' The movement must be saved before a complementary note can be tied to it.
        If Controlador_Movimento.Linha.Ordem = 0 Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida & ".", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        ' A complementary NF-e can't be sent while offline.
        If Ambiente.Banco_Dados.Base_OffLine Then
            Exibir_Dialogo("Atenção", "Não será possível enviar NF-e Complementar quando estiver em modo offline.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        ' "55" is the NF-e model code. A movement with no model 55 document, or one whose summary
        ' has Tipo_Documento "T", is treated as having no NF-e issued.
        If Not Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("55") OrElse
           Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Tipo_Documento = "T" Then

            Exibir_Dialogo("Atenção", "Não foi emitida NF-e para esta " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        ' The original NF-e must be authorized: it needs an authorization protocol, no denial
        ' protocol and no cancellation. Any one of these failing is enough to refuse.
        If String.IsNullOrEmpty(Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Protocolo_Autorizacao) OrElse
           Not String.IsNullOrEmpty(Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Protocolo_Denegado) OrElse
           Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Documento_Cancelado Then

            Exibir_Dialogo("Atenção", "A opção de nota fiscal complementar está disponível apenas para sequências com NF-e autorizada.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        ' Even after all the document checks pass, the user still needs this permission to open
        ' the screen.
        If Not Controlador_Movimento.Permissoes_Movimento.PODE_ACESSAR_NFE_COMPLEMENTAR("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para acessar a tela de NF-e Complementar.") Then
            Exibir_Dialogo("Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para acessar a tela de NF-e Complementar.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        ' The complementary screen receives the whole movement controller, so it works on the same
        ' row and documents checked above.
        Dim tela As New Tela_NFe_Complementar(Controlador_Movimento, Retorna_Objeto_Foco_Aba_Atual())
        Modulo_Animacoes.Exibir_Tela(tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    ''' <summary>
    ''' This hook is empty here. B_NFe_MouseUp calls it inside its Try, so an override can throw to
    ''' stop the send, and its message is then shown to the user.
    ''' </summary>
    Protected Overridable Sub Verificar_Configuracoes_NFe()
    End Sub
    ''' <summary>
    ''' This hook is empty here. It runs right after Verificar_Configuracoes_NFe, under the same
    ''' Try, so a thrown exception stops the send the same way.
    ''' </summary>
    Protected Overridable Sub Verificar_Permissao_Enviar_NFe()
    End Sub
    Protected Overridable Sub Verificar_Permissao_Cancelar_NFe()
    End Sub
    ''' <summary>
    ''' The interface entry point goes through the button handler, so callers outside the screen get
    ''' every check the button applies.
    ''' </summary>
    Public Sub Chamar_Enviar_NFe() Implements ITela_Movimento.Enviar_NFe
        B_NFe_MouseUp()
    End Sub
    Public Sub B_NFe_MouseUp()
        ' An unsaved movement has no fiscal documents to look up, so the send stops here.
        If Controlador_Movimento.Linha.Ordem = 0 Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida & ".", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        ' On the offline database, sending is allowed only for a movement with Alteracoes_Offline
        ' set. A movement that is no longer marked that way is reported as already synchronized
        ' online and stops here.
        If Ambiente.Banco_Dados.Base_OffLine AndAlso Not Controlador_Movimento.Linha.Alteracoes_Offline Then
            Exibir_Dialogo("Atenção", "Essa " & Controlador_Movimento.Entrada_Saida & " já foi sincronizada para a base online, não será possível enviar a NF-e.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        Dim Itens_Erro As Dictionary(Of Movimento_Item, Exception)
        Dim permite_nfe As Boolean
        Dim erro$
        Try
            Verificar_Configuracoes_NFe()
            Verificar_Permissao_Enviar_NFe()

            'Validação dos itens movimentados
            Itens_Erro = Controlador_Movimento.Controlador_Itens.Validar_Itens()

            If Not (Itens_Erro Is Nothing) AndAlso Itens_Erro.Count > 0 Then
                UC_Movimento_Erro_Item_Nao_Importado.Exibir(Itens_Erro, Tela_Raiz, Tela_Em_Si, "Itens incorretos", Retorna_Objeto_Foco_Aba_Atual())
                Exit Sub
            End If

            ' The send starts out refused, and the default reason assumes the NF-e is already
            ' authorized; the checks below can only lift or renew that refusal.
            permite_nfe = False
            erro = "NFe já foi autorizada."

            ' Verifica se documento fiscal já existe e pode ser enviado
            Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Controlador_Movimento.Linha.Ordem)

            ' With no model 55 document yet, a first send is allowed.
            If Not Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("55") Then permite_nfe = True
            If Not permite_nfe Then
                ' An existing NF-e may be sent again if it has no access key, or if it has a key
                ' but neither an authorization nor a denial protocol. For example, key set and
                ' both protocols empty allows a retry, while key set with an authorization
                ' protocol stays refused with "NFe já foi autorizada.".
                If Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Chave_Acesso = "" Or
                   (Not Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Chave_Acesso = "" And
                    Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Protocolo_Autorizacao = "" And
                    Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Protocolo_Denegado = "") Then
                    permite_nfe = True
                End If
            End If

            If Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("55") Then
                ' A note marked Exportada triggers a warning that an outside program may already
                ' have sent it. Answering "Não" refuses with "Essa NFe foi exportada.", and
                ' answering "Sim" leaves the earlier decision as it was.
                If Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Exportada = True Then
                    If Dialogo_Modal.Mostrar("Atenção", "Esta NFe foi exportada para ser enviada por um programa externo." & vbCrLf & "Se você já enviou por outro software NÃO deve continuar" & vbCrLf & "Deseja continuar?",
                                             B_NFe, {"Sim", "Não"}, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Medio) = "Não" Then
                        permite_nfe = False
                        erro = "Essa NFe foi exportada."
                    End If
                End If
            End If

            ' Only when the send is allowed does Enviar_NFe open the send screen; otherwise the
            ' chosen reason is shown.
            If permite_nfe Then
                Enviar_NFe()
            Else
                Exibir_Dialogo("Atenção", erro, Nothing, False, Nothing)
            End If
        Catch ex As Exception
            ' Exceptions from the overridable hooks, item validation or the document lookup end up
            ' here as a plain message.
            Exibir_Dialogo("Atenção", ex.Message, Nothing, False, Nothing)
        End Try

    End Sub
    Private Sub Enviar_NFe()
        Dim _tela_raiz = Tela_Raiz
        Dim _tela_em_si = Tela_Em_Si

        ' If the shortcut screen is currently a child of Tela_Raiz, the send screen is placed
        ' inside the shortcut screen's own root, so it appears above it rather than behind it.
        If Not Tela_Atalho Is Nothing AndAlso Tela_Raiz.Children.Contains(Tela_Atalho) Then
            _tela_raiz = Tela_Atalho.Tela_Raiz
            _tela_em_si = Tela_Atalho.Tela_Em_Si
        End If

        Dim _Tela_Enviar_NFe As New Tela_Enviar_NFe(_tela_raiz, _tela_em_si, Enumerador.Movimento.Identificacao_Documento.NFe)
        ' The send screen works through the movement's NF-e controller, the same object whose
        ' message and error list are cleared next, so no text from a previous attempt is carried
        ' over.
        _Tela_Enviar_NFe.Controlador = Controlador_Movimento.Controlador_Movimento_NFe

        'Limpa mensagem
        Controlador_Movimento.Controlador_Movimento_NFe.Mensagem = String.Empty
        'Limpa lista de erro
        Controlador_Movimento.Controlador_Movimento_NFe.Lista_Erros.Clear()
        ' When the send screen closes, FocusCurrentTabAfterCriaVenda runs to return focus to the
        ' current tab.
        AddHandler _Tela_Enviar_NFe.Fechou_tela, AddressOf FocusCurrentTabAfterCriaVenda
        ' Fundo.Atualizar is passed as the opacity callback of the overlay animation.
        Modulo_Animacoes.Exibir_Tela(_Tela_Enviar_NFe, _tela_raiz, _tela_em_si, True, 300, 0, True, New Animacoes.Opacidade_CallBack(AddressOf Fundo.Atualizar), Nothing, True, Nothing)
    End Sub

    ''' <summary>
    ''' An empty asynchronous hook that a derived screen can override.
    ''' </summary>
    Protected Overridable Async Function Funcoes_Pos_Envio_NFe() As Task
    End Function

#End Region

End Class
