' Menu actions for a movement screen (an entry or an exit): printing, barcode payment booklets,
' lot and serial entry, the loan settlement date, deleting the movement, closing the cash day,
' accessory expenses, NFS-e data and changing sellers. Most actions first test
' Controlador_Movimento.Linha_Nova and stop with a dialog until a saved movement is loaded. Child
' screens are placed over Tela_Raiz/Tela_Em_Si through Exibir_Tela, and their outcome comes back
' through event handlers attached here (Pesquisa_Concluida, Confirmou, Dialogo_Concluido, Gravou,
' Concluiu_Troca). Printing paths consult the overridable Permitir_Impressao gate, and most
' actions record what was done through Grava_Log_V2.
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Seguranca
Imports S9_Utilitarios_Dados
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public MustInherit Class MovementScreenBase
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged, ITela_Edicao_Local, ITela_Movimento, ITela_Pai_Menu_Fiscal


#Region " Declarações "

#End Region

#Region " Impressao "
    ''' <summary>
    ''' Builds the entries report for the loaded movement only, passing its Sequencia to the
    ''' report's controller, and docks it into Menu_Pai with Acoplar instead of showing it as an
    ''' overlay like the other screens here.
    ''' </summary>
    Private Sub B_Relatorio_Entrada_MouseUp()
        ' somente para relatório de entrada

        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " + Controlador_Movimento.Entrada_Saida_Minusculo + ".", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
        Else
            ' The report type is fixed to Rel_Entradas, so this path serves entry movements
            ' whatever the loaded direction is.
            Dim Tela_Impressao = New Tela_Rel_Entradas_Saidas(Enumerador.Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento.Rel_Entradas)
            Tela_Impressao.Controlador.Sequencia = Controlador_Movimento.Linha.Sequencia
            ' Configuration happens before Acoplar so that the report already knows its parent
            ' menu and title when it is docked.
            Tela_Impressao.Configurar(Menu_Pai, Menu_Pai.Movimento, "Relatório de Entradas", False)

            Menu_Pai.Acoplar(Tela_Impressao)
        End If

    End Sub

    Protected Overridable Sub Emitir_Faturas()

    End Sub
    ''' <summary>
    ''' Interface entry point that reuses the button handler, so callers through ITela_Movimento
    ''' pass the same saved-movement, financial and printing checks.
    ''' </summary>
    Public Sub Carne_Codigo_Barras() Implements ITela_Movimento.Carne_Codigo_Barras ' essa função é chamada na sobrecarga
        B_Carne_Com_Codigo_Barras_MouseUp()
    End Sub
    ''' <summary>
    ''' Three gates in order: the movement must be saved, its financial part must be effective, and
    ''' Permitir_Impressao must return True; failing any of them leaves without opening the booklet
    ''' screen.
    ''' </summary>
    Public Sub B_Carne_Com_Codigo_Barras_MouseUp()

        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " + Controlador_Movimento.Entrada_Saida_Minusculo + ".", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
        Else
            If Controlador_Movimento.Linha.Efetivado_Financeiro = False Then
                Exibir_Dialogo("Atenção", "Para usar esta tela precisa efetivar o financeiro.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Else
                If Permitir_Impressao() = False Then Exit Sub
                ' Exibir tela emissão carne com código de barra
                Dim Raiz_Tela As Grid = Tela_Raiz : Dim Pai_Tela = Tela_Em_Si
                ' When a shortcut screen is open inside Tela_Raiz, the booklet screen is hosted in
                ' that shortcut screen's root and parent instead, so it appears over what the user
                ' is actually looking at.
                If Not Tela_Atalho Is Nothing AndAlso Tela_Raiz.Children.Contains(Tela_Atalho) Then Raiz_Tela = Tela_Atalho.Tela_Raiz : Pai_Tela = Tela_Atalho.Tela_Em_Si
                ' The booklet screen is identified by the movement's Sequencia together with its
                ' Ordem_Filial.
                Dim Tela_Emissao_Carne = New Tela_Emissao_Carne_Codigo_Barras_Saidas(Controlador_Movimento.Linha.Sequencia, Controlador_Movimento.Linha.Ordem_Filial)

                Exibir_Tela(Tela_Emissao_Carne, Raiz_Tela, Pai_Tela, True, 300, 0, True, Nothing, Nothing, True, Nothing)

                ' The booklet controller's search-completed event is routed back to
                ' OnSearchCompletedHandler on this screen; the handler is attached after the
                ' screen is shown.
                AddHandler Tela_Emissao_Carne.Controlador.Pesquisa_Concluida, AddressOf OnSearchCompletedHandler
            End If
        End If

    End Sub

    Private Sub B_Ticket_Saida_MouseUp()
        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " + Controlador_Movimento.Entrada_Saida_Minusculo + ".", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
        Else
            If Permitir_Impressao() = False Then Exit Sub

        End If
    End Sub

#End Region

#Region " Lotes "
    Private Sub Lancar_Lote_MouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Lancar_Lote.MouseUp
        ' Lot entry and serial entry both delegate to the product/service header control and act
        ' on the item line currently selected in the items controller, passing the header's
        ' add-item button along.
        _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Mostrar_Lotes(Controlador_Movimento.Controlador_Itens.Linha, False, _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Button_Adicionar_Item)
    End Sub

    Private Sub Lancar_Serie_MouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Lancar_Serie.MouseUp
        _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Mostrar_Series(Controlador_Movimento.Controlador_Itens.Linha, False, _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Button_Adicionar_Item)
    End Sub

#End Region

#Region " Fiscal "
    ''' <summary>
    ''' Incluir sobrecarga para subir o permitir impressao até o menu_pai que manda para todas as abas.
    ''' </summary>
    Protected Overridable Function Permitir_Impressao() As Boolean
        ' Default allows printing; a derived screen can override it to block print actions, and
        ' the callers here exit as soon as it returns False.
        Return True
    End Function

    ''' <summary>
    ''' The settlement date screen receives this screen and the product search box. With
    ''' Continuar_Gravando set, confirming the date fires SaveMouseUpHandler so that a pending save
    ''' resumes; the menu button passes False, so confirming there only closes the screen.
    ''' </summary>
    Public Sub Chamar_Tela_Data_Acerto_Emprestimo(Optional Continuar_Gravando As Boolean = False)
        Dim Tela_Data_Acerto = New Tela_Informar_Data_Acerto_Emprestimo(Me, _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ)

        Exibir_Tela(Tela_Data_Acerto, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        If Continuar_Gravando Then AddHandler Tela_Data_Acerto.Confirmou, AddressOf SaveMouseUpHandler

        Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Tela, "Abriu Data de Acerto do Empréstimo ", True, True)

    End Sub
    Private Sub B_Data_Acerto_Emprestimo_MouseUp(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Data_Acerto_Emprestimo.MouseUp
        Chamar_Tela_Data_Acerto_Emprestimo(False)
    End Sub

    ''' <summary>
    ''' Checks run from cheapest to strictest: saved movement, consignment operation type, delete
    ''' permission, the DELETE security function, fiscal module use, and authorized CF-e SAT or NF-e
    ''' documents. Only when all of them pass is the confirmation dialog opened.
    ''' </summary>
    Private Sub B_Apagar_Movimento_MouseUp(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Apagar_Movimento.MouseUp
        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " + Controlador_Movimento.Entrada_Saida_Minusculo + ".", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If

        ' Consignment sales and returns on exits, and consignment purchases and returns on
        ' entries, cannot be deleted; the stored Tipo_Operacao is compared with the code read from
        ' the matching enumerator value.
        If Controlador_Movimento.Entrada_Saida_Enum = Enumerador.Movimento.Tipo_Movimento.Saida Then
            If Controlador_Movimento.Linha.Tipo_Operacao = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Venda_Consignado) Then
                Exibir_Dialogo("Atenção", "Não é possível apagar uma operação de 'Venda de Produtos Consignados'.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
                Exit Sub
            End If
            If Controlador_Movimento.Linha.Tipo_Operacao = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Devolucao_Consignado) Then
                Exibir_Dialogo("Atenção", "Não é possível apagar uma operação de 'Devolução de Produtos Consignados'.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
                Exit Sub
            End If
        Else
            If Controlador_Movimento.Linha.Tipo_Operacao = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Entrada.Compra_Consignado) Then
                Exibir_Dialogo("Atenção", "Não é possível apagar uma operação de 'Compra de Produtos Consignados'.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
                Exit Sub
            End If
            If Controlador_Movimento.Linha.Tipo_Operacao = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Entrada.Devolucao_Consignado) Then
                Exibir_Dialogo("Atenção", "Não é possível apagar uma operação de 'Devolução de Produtos Consignados'.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
                Exit Sub
            End If
        End If

        ' The permission method receives the denial text and the same text is shown when it
        ' refuses; after this, Consultar_Seguranca for DELETE must also return True or the method
        ' exits silently.
        If Not Controlador_Movimento.Permissoes_Movimento.PODE_APAGAR_MOVIMENTO("O funcionário '" + Ambiente.Usuario_Atual.Instancia.Apelido + "' não tem permissão para apagar " + Controlador_Movimento.Entrada_Saida_Minusculo + ".") Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" + Ambiente.Usuario_Atual.Instancia.Apelido + "' não tem permissão para apagar " + Controlador_Movimento.Entrada_Saida_Minusculo + ".", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Retorna_Objeto_Foco_Aba_Atual, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        Else
            ' Verifica retorno da função de seguranca: 
            If Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, Nome_Tela_Seguranca, Classe_Segurancas.Tipo_Funcao.DELETE, B_Gravar, "", True) = False Then Exit Sub


            ' In a branch that uses the fiscal modules, any fiscal document linked to the movement
            ' blocks deletion, whether or not that document was authorized.
            If Ambiente.Filial_Atual.Instancia.Utilizo_Modulos_Fiscais AndAlso Controlador_Movimento.Existe_Documento_Fiscal_Associado Then
                Exibir_Dialogo("Atenção", "Por utilizar o sistema para emissão de Documentos Fiscais, esta função está desabilitada.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
                Exit Sub
            End If

            ' Model 59 (CF-e SAT) counts as authorized when its access key is filled in. AndAlso
            ' makes sure Resumo_Documento is only read for a document that exists.
            If Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("59") AndAlso String.IsNullOrEmpty(Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("59").Chave_Acesso) = False Then
                Exibir_Dialogo("Atenção", "Essa " + Controlador_Movimento.Entrada_Saida_Minusculo + " teve um CF-e S@T emitido e autorizado. Essa nota deve ser enviada para o Sped Fiscal / Sped Contribuições. Por esse motivo não é possível apagá-la.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
                Exit Sub
            End If

            ' Model 55 (NF-e) counts as authorized when its authorization protocol is filled in;
            ' the same short-circuit protects the Resumo_Documento call.
            If Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("55") AndAlso String.IsNullOrEmpty(Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Protocolo_Autorizacao) = False Then
                Exibir_Dialogo("Atenção", "Essa " + Controlador_Movimento.Entrada_Saida_Minusculo + " teve uma NF-e emitida e autorizada. Essa nota deve ser enviada para o Sintegra / Sped Fiscal. Por esse motivo não é possível apagá-la.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
                Exit Sub
            End If

            ' Exibir janela, verificar se deseja apagar
            Dim Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "Ao apagar uma " + Controlador_Movimento.Entrada_Saida_Minusculo + " seu estoque ou movimentação financeira não serão apagados. Deseja prosseguir e apagar a " + Controlador_Movimento.Entrada_Saida_Minusculo + "?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio, Nothing, _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ, False, "", True, False)

            ' The default answer is "Não"; the actual deletion depends on OnDialogCompletedAsync,
            ' and this method returns as soon as the dialog is open.
            AddHandler Dialogo.Dialogo_Concluido, AddressOf OnDialogCompletedAsync

        End If


    End Sub

    ''' <summary>
    ''' Overridable so that a derived screen can change the deletion log. The text comes out like
    ''' "Ordem:12 Seq.:3 Tipo:&lt;code&gt; Valor:150 Efetivado Estoque:Sim Efetivado
    ''' Financeiro:Não".
    ''' </summary>
    Protected Overridable Sub Gravar_Log_Apagar()
        Dim Texto_Log As Object = "Ordem:" + CStr(Controlador_Movimento.Linha.Ordem) +
            " Seq.:" + CStr(Controlador_Movimento.Linha.Sequencia) +
            " Tipo:" + Controlador_Movimento.Linha.Tipo_Operacao +
            " Valor:" + CStr(Controlador_Movimento.Linha.Preco_Total_Com_Desconto_Somado) +
            " Efetivado Estoque:"

        ' Stock is logged as effective only if it was made effective and not later reversed; for
        ' example Efetivado_Estoque True with Desefetivado_Estoque True gives "Não".
        Texto_Log &= IIf(Controlador_Movimento.Linha.Efetivado_Estoque AndAlso Not Controlador_Movimento.Linha.Desefetivado_Estoque, "Sim", "Não")
        Texto_Log &= " Efetivado Financeiro:"
        ' The financial flag follows the same rule: effective and not reversed gives "Sim",
        ' anything else gives "Não".
        Texto_Log &= IIf(Controlador_Movimento.Linha.Efetivado_Financeiro And Not Controlador_Movimento.Linha.Desefetivado_Financeiro, "Sim", "Não")

        Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.Apagar, Texto_Log, False, False)

    End Sub

#Region " Fechar Dia "

    ''' <summary>
    ''' Closing needs a logged-in cash register, and an Ordem of 0 for Caixa_Atual is treated as
    ''' having none.
    ''' </summary>
    Private Sub B_Fechar_Dia_MouseUp()
        Dim Origem = System.Windows.Input.FocusManager.GetFocusedElement(Me)

        If Ambiente.Caixa_Atual.Ordem = 0 Then
            Exibir_Dialogo("Atenção", "Para usar a função fechar caixa precisa logar em um caixa.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If

        Dim Texto_Erro = ""
        Try
            ' The screen is disabled while Fechar_Dia runs, to block input; it is re-enabled on
            ' both the success path and the exception path, so a failure never leaves it locked.
            Tela_Em_Si.IsEnabled = False

            Dim Classe_Movimento_Caixa = New Classe_Movimento_Caixa_v2
            Classe_Movimento_Caixa.Fechar_Dia(Ambiente.Filial_Atual.Instancia.Ordem, Ambiente.Caixa_Atual.Ordem)

            Tela_Em_Si.IsEnabled = True

            Exibir_Dialogo("Gravado", "Fechamento de caixa realizado com sucesso.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)

            Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Tela, "Realizou fechamento do Caixa" + Ambiente.Caixa_Atual.Codigo + " - " + Ambiente.Caixa_Atual.Nome, False, False)

        Catch ex As Exception
            ' Any exception from the closing is reported to the user by its message only, and no
            ' log is written on that path.
            Texto_Erro = ex.Message
            Tela_Em_Si.IsEnabled = True

            Exibir_Dialogo("Atenção", Texto_Erro, Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
        End Try
    End Sub
#End Region

#End Region

#Region " Despesas Acessórias "

    ''' <summary>
    ''' The factory result is kept in _Tela_Despesas_Acessorias. If the factory returns Nothing, no
    ''' screen is shown, but the opening is still logged.
    ''' </summary>
    Private Sub Chamar_Tela_Despesas_Acessorias()
        _Tela_Despesas_Acessorias = Instanciar_Tela_Despesas_Acessoarias()

        If _Tela_Despesas_Acessorias IsNot Nothing Then Exibir_Tela(_Tela_Despesas_Acessorias, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Tela, "Abriu tela de Despesas Acessórias", True, True)
    End Sub

    Private Sub B_Despesas_Acessorias_MouseUp(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles B_Despesas_Acessorias.MouseUp

        Chamar_Tela_Despesas_Acessorias()

    End Sub
#End Region

#Region " Dados NFSe "


    Private Sub B_Informacao_NFSe_MouseUp(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Informacao_NFSe.MouseUp
        Chamar_Tela_Dados_NFSe()
    End Sub

    ''' <summary>
    ''' Requires a saved movement, no items removed since it was loaded, and only service items. For
    ''' example, 3 original items with one removed and not yet saved gives 3 &lt;&gt; 2, and the
    ''' user is asked to save first.
    ''' </summary>
    Public Sub Chamar_Tela_Dados_NFSe()
        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " + Controlador_Movimento.Entrada_Saida + ".", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If

        If Controlador_Movimento.Controlador_Itens.Qtde_Original_Itens <> Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Count Then
            Exibir_Dialogo("Atenção", "Existe produtos/serviços removidos recentemente, grave a " + Controlador_Movimento.Entrada_Saida + " para poder continuar.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If

        ' Items for which IsNotProductServiceItem returns True are counted; a single one is enough
        ' to refuse NFS-e data for this movement.
        Dim Qtde_Produtos = Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos_Tipo.Where(AddressOf IsNotProductServiceItem).Count
        If Qtde_Produtos > 0 Then
            Exibir_Dialogo("Atenção", "Os dados da NFSe devem ser cadastrados em " + Controlador_Movimento.Entrada_Saida_Minusculo_Plural + " somente com serviços.", Retorna_Objeto_Foco_Aba_Atual, False, Nothing)
            Exit Sub
        End If

        _Tela_Dados_NFSe = Instanciar_Tela_Dados_NFSe()
        ' The movement's Ordem is written both to the NFS-e data line and to its controller, so
        ' the data screen loads and saves against this movement.
        _Tela_Dados_NFSe.Controlador_Movimento.Controlador_Dados_NFSe.Linha.Ordem_Movimento = Controlador_Movimento.Linha.Ordem
        _Tela_Dados_NFSe.Controlador_Movimento.Controlador_Dados_NFSe.Ordem_Movimento = Controlador_Movimento.Linha.Ordem

        Exibir_Tela(_Tela_Dados_NFSe, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Tela, "Abriu Tela de NFSe", True, True)

    End Sub

    ''' <summary>With its NFS-e data saved, the movement's NFS-e is sent from its sending screen.</summary>
    Private Sub _Tela_Dados_NFSe_Gravou() Handles _Tela_Dados_NFSe.Gravou
        Dim Tela_NFSe = Instancia_Tela_Enviar_NFSe(Tela_Raiz, Tela_Em_Si)
        ' The order is copied into a local variable now, so the callback run by Exibir_Tela sends
        ' the NFS-e for this movement using the value read at this moment.
        Dim Ordem As Integer = Controlador_Movimento.Linha.Ordem
        Exibir_Tela(Tela_NFSe, Tela_Raiz, Tela_Em_Si, CallBack:=Sub() Tela_NFSe.Enviar_NFSe_Movimento(Ordem))
    End Sub

#End Region

#Region " Troca Vendedor "

    ''' <summary>
    ''' A Nothing seller means the swap was cancelled and nothing changes. Vendedor 1 and Vendedor 2
    ''' rewrite the movement's seller and the current item's detail field; any other type changes
    ''' the operator instead.
    ''' </summary>
    Private Sub _UC_Troca_Vendedor_Concluiu_Troca1(ByVal Vendedor As S9_Classe_Dados.Funcionarios, ByVal Tipo As UC_Movimento_Troca_Vendedor.Tipo_Vendedor) Handles _UC_Troca_Vendedor.Concluiu_Troca

        If Vendedor Is Nothing Then Exit Sub

        Dim Texto = ""

        Select Case Tipo
            Case UC_Movimento_Troca_Vendedor.Tipo_Vendedor.Vendedor1
                ' The items' seller keys are grouped to see whether they differ. Item keys 5, 5
                ' and 7 make two groups, so the user is warned that saving will set every item to
                ' the new seller.
                Dim Grupo = Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Cast(Of S9_Classes.Movimento_Item)().Select(AddressOf SellerOrderKey).GroupBy(AddressOf IdentityInt)

                If Grupo.Count > 1 Then
                    Texto = String.Format("Ao gravar esta {0} todos os produtos e serviçõs terão o Vendedor 1 trocado para {1} - {2}.", Controlador_Movimento.Entrada_Saida_Minusculo, Vendedor.Codigo, Vendedor.Apelido)
                End If

                ' The swap is applied to the movement first, so the Controlador_Vendedor_1 line
                ' read below already holds the new seller.
                Controlador_Movimento.Troca_Vendedor1(Vendedor.Ordem)

                ' Only an item line with a code loaded from the database gets its seller field
                ' updated. Desabilita_Buscas is set before the values so that filling them does
                ' not start a seller search.
                If Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Codigo <> "" Then
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Desabilita_Buscas = True
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Chave = Controlador_Movimento.Controlador_Vendedor_1.Linha.Codigo
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Detalhe = Controlador_Movimento.Controlador_Vendedor_1.Linha.Nome
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Salvar = Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem
                End If

                Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Tela, "Trocou o Vendedor 1 para:" + CStr(Controlador_Movimento.Controlador_Vendedor_1.Linha.Codigo) + " - " + Controlador_Movimento.Controlador_Vendedor_1.Linha.Nome, True, True)
            Case UC_Movimento_Troca_Vendedor.Tipo_Vendedor.Vendedor2

                ' Same grouping check as for Vendedor 1, here over the keys produced by
                ' SellerOrderKey2.
                Dim Grupo = Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Cast(Of S9_Classes.Movimento_Item)().Select(AddressOf SellerOrderKey2).GroupBy(AddressOf IdentityInt2)

                If Grupo.Count > 1 Then
                    Texto = String.Format("Ao gravar esta {0} todos os produtos e serviçõs terão o Vendedor 2 trocado para {1} - {2}.", Controlador_Movimento.Entrada_Saida_Minusculo, Vendedor.Codigo, Vendedor.Apelido)
                End If


                ' The Vendedor 2 swap is applied first so that the Controlador_Vendedor_2 line
                ' below reflects the new seller.
                Controlador_Movimento.Troca_Vendedor2(Vendedor.Ordem)

                If Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Codigo <> "" Then
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Desabilita_Buscas = True
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Chave = Vendedor.Ordem
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Chave = Controlador_Movimento.Controlador_Vendedor_2.Linha.Codigo
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Detalhe = Controlador_Movimento.Controlador_Vendedor_2.Linha.Nome
                    Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Salvar = Controlador_Movimento.Controlador_Vendedor_2.Linha.Ordem
                End If

                Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Tela, "Trocou o Vendedor 2 para:" + CStr(Controlador_Movimento.Controlador_Vendedor_2.Linha.Codigo) + " - " + Controlador_Movimento.Controlador_Vendedor_2.Linha.Nome, True, True)

            Case Else
                ' The operator swap needs no per-item update, so its log uses the chosen
                ' employee's own code and name.
                Controlador_Movimento.Troca_Operador(Vendedor.Ordem)
                Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Tela, "Trocou o Operador para:" + CStr(Vendedor.Codigo) + " - " + Vendedor.Nome, True, True)
        End Select


        ' The warning is shown after the swap and its log, and only when items had more than one
        ' distinct seller; an operator swap never sets the text.
        If Not String.IsNullOrEmpty(Texto) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Texto, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ, Nothing, "", TextAlignment.Center, False, True, False)
        End If

    End Sub
#End Region



End Class
