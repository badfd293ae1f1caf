' Implements the parts of the movement screen that swap sellers and the commissioned person, open
' the discount and surcharge panels and apply their result, import items, load, clear and focus a
' document, and show serial, lot and email dialogs. Most entry points first check the shared
' Controlador_Movimento.Linha, usually whether it is effected in stock or finance, and then open a
' panel through Exibir_Tela. That panel goes over Tela_Raiz with Tela_Em_Si disabled, or over the
' shortcut screen's grids when that screen is open. Panels are kept in fields such as _UC_Desconto
' and _UC_Acrescimo so their Calcula_Desconto_Acrescimo events reach
' Confirmar_Calculo_Desconto_Acrescimo. That method runs the Antes hook, the proration, then the
' commission and cost steps or Aplica_Desconto, and finally the Depois hook.
Imports S9_Ambiente

Partial Public MustInherit Class MovementScreenBase
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements System.ComponentModel.INotifyPropertyChanged, ITela_Edicao_Local, ITela_Movimento, ITela_Pai_Menu_Fiscal

#Region "Trocas Codigos Fixos"

    ''' <summary>
    ''' Chama a troca do Vendedor 1 sem o clique do usuário.
    ''' </summary>
    Public Sub Trocar_Vendedor1() Implements ITela_Movimento.Trocar_Vendedor1
        ' Unlike the button handler, this path skips Verifica_Conexao_Base_Dados and goes straight
        ' to validation and the panel.
        Chamar_Troca_Vendedor(UC_Movimento_Troca_Vendedor.Tipo_Vendedor.Vendedor1)
    End Sub

    ''' <summary>
    ''' Chama a troca do Vendedor 2 sem o clique do usuário.
    ''' </summary>
    Public Sub Trocar_Vendedor2() Implements ITela_Movimento.Trocar_Vendedor2
        Chamar_Troca_Vendedor(UC_Movimento_Troca_Vendedor.Tipo_Vendedor.Vendedor2)
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order and the first failure shows its dialog and returns False: the
    ''' effected check, the exclusive-seller check (seller 1 only), then Validar_Momento_Troca.
    ''' Chamar_Troca_Vendedor and the seller 2 removal both depend on it.
    ''' </summary>
    Public Function Valida_Troca_Vendedor(ByVal Tipo As UC_Movimento_Troca_Vendedor.Tipo_Vendedor) As Boolean
        ' Either effectuation blocks the swap; Or evaluates both flags even when the first is
        ' already True.
        Dim Verifica_Efetivacao = Controlador_Movimento.Linha.Efetivado_Estoque Or Controlador_Movimento.Linha.Efetivado_Financeiro
        If Verifica_Efetivacao Then
            ' The focus target follows Tipo, so the dialog hands focus back to the button of the
            ' seller being changed.
            Exibir_Dialogo("Atenção", "Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " já foi efetivada e não pode ser alterada.",
                       If(Tipo = UC_Movimento_Troca_Vendedor.Tipo_Vendedor.Vendedor1, B_Trocar_Vendedor1, B_Trocar_Vendedor2), False, Nothing)
            Return False
        End If

        If Tipo = UC_Movimento_Troca_Vendedor.Tipo_Vendedor.Vendedor1 Then
            ' Only seller 1 is bound by the customer's exclusive-seller flag; seller 2 stays
            ' changeable for such customers.
            If Controlador_Movimento.Controlador_Cli_For.Linha.Vendedor_Exclusivo Then
                Exibir_Dialogo("Atenção", "Esse cliente exige esse vendedor.", B_Trocar_Vendedor1, False, Nothing)
                Return False
            End If
        End If

        ' Translates the panel's enum into Tipo_Troca and picks the matching button, e.g.
        ' Vendedor2 gives Tipo_Troca.Vendedor2 with B_Trocar_Vendedor2 as focus target.
        If Not Validar_Momento_Troca(If(Tipo = UC_Movimento_Troca_Vendedor.Tipo_Vendedor.Vendedor1, Tipo_Troca.Vendedor1, Tipo_Troca.Vendedor2),
             If(Tipo = UC_Movimento_Troca_Vendedor.Tipo_Vendedor.Vendedor1, B_Trocar_Vendedor1, B_Trocar_Vendedor2)) Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Validation comes first, so a refused swap never creates the panel and leaves
    ''' _UC_Troca_Vendedor as it was.
    ''' </summary>
    Public Sub Chamar_Troca_Vendedor(ByVal Tipo As UC_Movimento_Troca_Vendedor.Tipo_Vendedor)
        If Not Valida_Troca_Vendedor(Tipo) Then Exit Sub
        _UC_Troca_Vendedor = Instancia_Troca_Vendedor(Me, Tipo)
        Dim Principal = Tela_Raiz
        Dim Desabilitar = Tela_Em_Si
        ' The panel's Container and Container_Desabilitar are set only in this branch, pointing
        ' them at the shortcut screen's grids so the panel lays over that screen instead of the
        ' movement screen.
        If Tela_Atalho_Troca_Aberta Then
            Principal = _Tela_Atalhos_Troca.Tela_Raiz
            Desabilitar = _Tela_Atalhos_Troca.Tela_Em_Si
            _UC_Troca_Vendedor.Container = Principal
            _UC_Troca_Vendedor.Container_Desabilitar = Desabilitar
        End If

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_UC_Troca_Vendedor, Principal, Desabilitar, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Private Sub B_Trocar_Vendedor1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Trocar_Vendedor1.Click
        ' The connection check runs before validation, because validation reads the document and
        ' customer lines.
        Verifica_Conexao_Base_Dados()
        Chamar_Troca_Vendedor(UC_Movimento_Troca_Vendedor.Tipo_Vendedor.Vendedor1)
    End Sub

    Private Sub B_Trocar_Vendedor2_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Trocar_Vendedor2.Click
        Verifica_Conexao_Base_Dados()
        Chamar_Troca_Vendedor(UC_Movimento_Troca_Vendedor.Tipo_Vendedor.Vendedor2)
    End Sub

    Private Sub B_Remover_Vendedor2_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Remover_Vendedor2.Click
        Verifica_Conexao_Base_Dados()
        ' Removal passes the same checks as a seller 2 swap, so an effected document or a refusal
        ' from Validar_Momento_Troca also blocks removal.
        If Not Valida_Troca_Vendedor(UC_Movimento_Troca_Vendedor.Tipo_Vendedor.Vendedor2) Then Exit Sub

        'O vendedor 2 será removido, não terá como desfazer
        Controlador_Movimento.Controlador_Vendedor_2.Nova_Linha()
        ' Zero is the cleared value for the header's seller 2 order; the new line on
        ' Controlador_Vendedor_2 clears the seller record itself.
        Controlador_Movimento.Linha.Ordem_Vendedor2 = 0
        ' The items already entered lose him too, as TROCAR gives its seller to every item.
        For Each Item In Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos
            ' Every item not marked deleted is cleared in the order, the code and the name, all
            ' three.
            Item.Linha_Banco_Dados.Ordem_Vendedor2 = 0 : Item.Linha_Banco_Dados.Codigo_Vendedor2 = 0 : Item.Linha_Banco_Dados.Nome_Vendedor2 = ""
        Next
        ' The item line currently being typed is cleared as well, so the next item entered does
        ' not pick up the removed seller 2.
        Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Inicializar()
        Controlador_Movimento.Controlador_Itens.Linha.Controlador_Vendedor_2.Nova_Linha()
        Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Vendedor2 = 0
        Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Codigo_Vendedor2 = 0
        Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Nome_Vendedor2 = ""
        ' The log is written only after every clearing step has run; the comment above already
        ' warns that none of it can be undone.
        Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Operacionais, "Removeu o Vendedor 2", True, True)
    End Sub

    Public Sub Trocar_Comissionado() Implements ITela_Movimento.Trocar_Comissionado
        ' Delegates to the click routine, so the interface call gets the same connection check and
        ' validations as the button.
        B_Trocar_Comissionado_Click()
    End Sub

    ''' <summary>
    ''' Repeats the effected check inline instead of calling Valida_Troca_Vendedor. Its dialog has
    ''' no focus target, and no exclusive-seller rule applies to the commissioned person.
    ''' </summary>
    Public Sub B_Trocar_Comissionado_Click()

        Verifica_Conexao_Base_Dados()
        Dim Verifica_Efetivacao = Controlador_Movimento.Linha.Efetivado_Estoque Or Controlador_Movimento.Linha.Efetivado_Financeiro
        If Verifica_Efetivacao Then
            Exibir_Dialogo("Atenção", "Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " já foi efetivada e não pode ser alterada.", Nothing, False, Nothing)
            Exit Sub
        End If
        If Not Validar_Momento_Troca(Tipo_Troca.Comissionado, B_Trocar_Comissionado) Then Exit Sub

        Dim Principal = Tela_Raiz
        Dim Desabilitar = Tela_Em_Si
        ' The commissioned person is chosen through the customer/supplier swap panel. It is
        ' created after validation and kept in _UC_Troca_Cli_For.
        _UC_Troca_Cli_For = Instancia_Troca_Cli_For(True)
        If Tela_Atalho_Troca_Aberta Then
            Principal = _Tela_Atalhos_Troca.Tela_Raiz
            Desabilitar = _Tela_Atalhos_Troca.Tela_Em_Si
            _UC_Troca_Cli_For.Container = Principal
            _UC_Troca_Cli_For.Container_Desabilitar = Desabilitar
        End If

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_UC_Troca_Cli_For, Principal, Desabilitar, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

#End Region

    ''' <summary>
    ''' Three guards must pass before the panel opens: items exist, no surcharge is summed, and in
    ''' fiscal mode nothing has been launched yet. Every refusal returns focus to the product search
    ''' field.
    ''' </summary>
    Public Sub Chamar_Tela_Descontos()
        'Obrigatório que os itens estejam informados
        If Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Count = 0 Then
            Exibir_Dialogo("Atenção", "Nenhum produto ou serviço foi lançado ainda.", _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ, False, Nothing)
            Exit Sub
        End If

        ' A summed surcharge blocks any discount, matching the surcharge panel, which refuses when
        ' a discount is summed.
        If Controlador_Movimento.Linha.Acrescimo_Valor_Somado > 0 Then
            Exibir_Dialogo("Atenção", "Já foi lançado desconto nesta " & Controlador_Movimento.Entrada_Saida_Minusculo & " e não será possível lançar um acréscimo", _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ, False, Nothing)
            Exit Sub
        End If

        ' Fiscal mode allows one launch only. With Desconto_Valor_Somado 5 and no surcharge, the
        ' panel is refused when fiscal and opens when not fiscal.
        If (Controlador_Movimento.Linha.Desconto_Valor_Somado > 0 Or Controlador_Movimento.Linha.Acrescimo_Valor_Somado > 0) And S9_Ambiente.Ambiente.Fiscal.Geral.Executando_Fiscal Then
            Exibir_Dialogo("Atenção", "Já foi lançado desconto nesta " & Controlador_Movimento.Entrada_Saida_Minusculo & " e não será possível lançar novamente.", _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ, False, Nothing)
            Exit Sub
        End If

        _UC_Desconto = Instanciar_Tela_Descontos()
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_UC_Desconto, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        ' The panel opens even for an effected document; only its new-entry grid is disabled, so
        ' existing entries can still be viewed.
        _UC_Desconto.Grid_Novos.IsEnabled = Not (Controlador_Movimento.Linha.Efetivado_Estoque Or Controlador_Movimento.Linha.Efetivado_Financeiro)

        Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Operacionais, "Abriu Tela de Descontos", True, True)

    End Sub

    Private Sub B_Desconto_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Desconto.MouseUp
        Chamar_Tela_Descontos()
    End Sub

    ''' <summary>
    ''' The surcharge panel, as the discount one: it needs items and no discount, and in fiscal mode a document takes
    ''' one discount or surcharge only. An effected document still shows the panel, with new entries disabled.
    ''' </summary>
    Public Sub Chamar_Tela_Acrescimos()
        ' The product search field is read once and reused as the focus target by all three
        ' refusal dialogs.
        Dim Foco = _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ
        If Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Count = 0 Then
            Exibir_Dialogo("Atenção", "Nenhum produto ou serviço foi lançado ainda.", Foco, False, Nothing)
            Exit Sub
        End If
        If Controlador_Movimento.Linha.Desconto_Valor_Somado > 0 Then
            Exibir_Dialogo("Atenção", "Já foi lançado desconto nesta " & Controlador_Movimento.Entrada_Saida_Minusculo & " e não será possível lançar um acréscimo", Foco, False, Nothing)
            Exit Sub
        End If
        If Controlador_Movimento.Linha.Acrescimo_Valor_Somado > 0 And S9_Ambiente.Ambiente.Fiscal.Geral.Executando_Fiscal Then
            Exibir_Dialogo("Atenção", "Já foi lançado acréscimo nesta " & Controlador_Movimento.Entrada_Saida_Minusculo & " e não será possível lançar novamente.", Foco, False, Nothing)
            Exit Sub
        End If

        ' The line passed in is the document line itself, so the panel works on
        ' Controlador_Movimento.Linha directly.
        _UC_Acrescimo = New UC_Movimento_Descontos_Acrescimos(Me, UC_Movimento_Descontos_Acrescimos.Tipo_Tela.Acrescimo, Controlador_Movimento.Linha, 100D, 100D, 100D, "", "", "")
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_UC_Acrescimo, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        ' As with discounts, the grid is disabled after the panel is shown.
        _UC_Acrescimo.Grid_Novos.IsEnabled = Not (Controlador_Movimento.Linha.Efetivado_Estoque Or Controlador_Movimento.Linha.Efetivado_Financeiro)

        Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Operacionais, "Abriu Tela de Acréscimos", True, True)
    End Sub

    Private Sub B_Acrescimo_MouseUp() Handles B_Acrescimo.MouseUp
        Chamar_Tela_Acrescimos()
    End Sub

    ''' <summary>
    ''' Both panels raise the same event into one handler; Novo_Desconto carries the old and new
    ''' discount and surcharge percentages compared below.
    ''' </summary>
    Private Sub _UC_Desconto_Acrescimo_Calcula_Desconto(ByVal Novo_Desconto As S9_Classes.Classe_Novos_Descontos_Acrescimos_Movimento) _
     Handles _UC_Desconto.Calcula_Desconto_Acrescimo, _UC_Acrescimo.Calcula_Desconto_Acrescimo

        Confirmar_Calculo_Desconto_Acrescimo(Novo_Desconto)

    End Sub

    ''' <summary>
    ''' Being Async Sub, the raising panel does not wait for it. On entry documents,
    ''' Depois_Calcula_Acrescimo_Desconto runs only after the awaited cost recalculation has
    ''' finished.
    ''' </summary>
    Private Async Sub Confirmar_Calculo_Desconto_Acrescimo(ByVal Novo_Desconto As S9_Classes.Classe_Novos_Descontos_Acrescimos_Movimento)

        ' The hook runs before the proration, while the document still holds its previous discount
        ' values.
        Call Antes_Calcula_Acrescimo_Desconto()

        'Rateia os valores de desconto / acréscimo com base no escolhido
        _Controlador_Movimento.Linha.Detalhe_Descontos_Sobre_Itens.Rateia_Descontos_Acrescimos_Valor_Com_Novo_Documento(Novo_Desconto)

        'Somente quando desconto / acréscimo sobre itens
        If S9_Funcoes.Funcoes.Verifica_Lista_Limpa(_Controlador_Movimento.Linha.Detalhe_Descontos_Sobre_Itens) Then

            ' The stored commission percentages are read before any change so they can be compared
            ' with the recalculated ones.
            Dim Perc_Comissao_Desconto_Banco = _Controlador_Movimento.Controlador_Desconto_Itens.Linha.Linha_Banco_Dados.Percentual_Desconto_Comissao
            Dim Perc_Comissao_Acrescimo_Banco = _Controlador_Movimento.Controlador_Desconto_Itens.Linha.Linha_Banco_Dados.Percentual_Acrescimo_Comissao

            'Verifica necessidade de recalcular comissão
            Dim Perc_Comissao_Desconto = _Controlador_Movimento.Recalcula_Comissao(Perc_Comissao_Desconto_Banco, Novo_Desconto.Desconto_Porc_Novo > Novo_Desconto.Desconto_Porc_Antigo)
            ' Recalcula_Comissao gets True for discounts when the new percentage exceeds the old,
            ' and True for surcharges when the new one is lower. Raising a discount from 5 to 10
            ' passes True; keeping a surcharge at 3 passes False.
            Dim Perc_Comissao_Acrescimo = _Controlador_Movimento.Recalcula_Comissao(Perc_Comissao_Acrescimo_Banco, Novo_Desconto.Acrescimo_Porc_Novo < Novo_Desconto.Acrescimo_Porc_Antigo)

            'Aumentar percentual de comissão e baixar preço 
            'Baixar percentual de comissão e aumentar preço
            'Tem aumentar ou diminuir para qualificar;
            If Perc_Comissao_Desconto_Banco <> Perc_Comissao_Desconto Or Perc_Comissao_Acrescimo_Banco <> Perc_Comissao_Acrescimo Then

                'Mantém percentual padrão, irá permitir checagem manual pelo usuário
                _Controlador_Movimento.Controlador_Desconto_Itens.Linha.Linha_Banco_Dados.Percentual_Desconto_Comissao = _Controlador_Movimento.Controlador_Desconto_Itens.Linha.Percentual_Desconto_Comissao
                ' The recalculated values serve only as the comparison. When either differs, the
                ' stored percentages are reset to the line's own Percentual_* values.
                _Controlador_Movimento.Controlador_Desconto_Itens.Linha.Linha_Banco_Dados.Percentual_Acrescimo_Comissao = _Controlador_Movimento.Controlador_Desconto_Itens.Linha.Percentual_Acrescimo_Comissao

                ' The line is marked unverified so the percentages left in place are checked
                ' again.
                _Controlador_Movimento.Controlador_Desconto_Itens.Linha.Verificada = False

            End If

            If Controlador_Movimento.Entrada_Saida_Enum = S9_Ambiente.Enumerador.Movimento.Tipo_Movimento.Entrada Then
                'Somente notas de entrada recalculam custo
                Call S9_Funcoes.Funcoes.Carrega_Dialogo_Linear("Calculando Descontos / Acréscimos")
                ' The screen stays disabled while the awaited recalculation runs and is re-enabled
                ' after the change notification, so no edit can interleave with it.
                Me.IsEnabled = False

                Await Controlador_Movimento.Recalcula_Itens_A_Partir_De_Desconto_Acrescimo(_Controlador_Movimento.Entrada_Saida_Enum, Retorna_Objeto_Evento(), True)

                _Controlador_Movimento.Envia_Propriedade_Alterada("")
                Me.IsEnabled = True
                Call S9_Funcoes.Funcoes.Fecha_Dialogo_Linear()

            Else
                'Nota de saída apenas aplica desconto
                _Controlador_Movimento.Aplica_Desconto()
            End If

        Else
            ' For this branch the commission and cost steps are skipped for both entry and exit
            ' documents; only the discount is applied.
            _Controlador_Movimento.Aplica_Desconto()
        End If

        Call Depois_Calcula_Acrescimo_Desconto()

    End Sub

    ''' <summary>
    ''' Empty overridable hooks: subclasses run code before the proration and after the discount or
    ''' recalculation is applied.
    ''' </summary>
    Protected Overridable Sub Antes_Calcula_Acrescimo_Desconto()

    End Sub

    Protected Overridable Sub Depois_Calcula_Acrescimo_Desconto()

    End Sub

#Region "Transferencia_Dados_Tela"

    ''' <summary>
    ''' Refusals are thrown rather than shown as dialogs, so callers must catch them. Checks run in
    ''' order: effectuation, import configuration, Corporate version, then the employee's
    ''' permission.
    ''' </summary>
    Public Sub Importar_Itens()

        If Controlador_Movimento.Linha.Efetivado_Estoque Or Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Throw New InvalidOperationException("Essa " & Controlador_Movimento.Entrada_Saida_Minusculo & " já está efetivada e não é possível alterá-la.")
        End If

        ' Refused only when both product and service import are disabled; either one alone still
        ' allows the import.
        If Me.Controlador_Movimento.Configuracoes_Movimento.NAO_PERMITE_IMPORTAR_PRODUTOS AndAlso Me.Controlador_Movimento.Configuracoes_Movimento.NAO_PERMITE_IMPORTAR_SERVICOS Then
            Throw New Exception("Esta tela está configurada para não permitr importar produtos / serviços de outras operações.")
        End If

        If Ambiente.Sistema.Instancia.Versao_ACP_Rodando = Ambiente.Versao_Shop.Corporate Then
            Throw New Exception(Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
        End If


        ' The permission call receives the same text that is thrown when it returns False.
        If Not Me.Controlador_Movimento.Permissoes_Movimento.PODE_IMPORTAR_PROD_SERV_OUTRA_OPERACAO("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para importar produtos/serviços de outra operação.") Then
            Throw New Exception("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para importar produtos/serviços de outra operação.")
        End If

        ' A separate controller in item-import mode, with cleared filters, drives the search, so
        ' the open document's controller is not reused for browsing.
        Dim Classe_Controlador = Instancia_Controlador()
        Classe_Controlador.Busca_Importacao_Itens = True
        Call Classe_Controlador.Controlador_Filtros.Limpar_Propriedades()

        Buscar_Movimento(Me.Tela_Raiz, Me.Tela_Em_Si, Retorna_Objeto_Foco_Aba_Atual(), Classe_Controlador, True, False)

    End Sub

    ''' <summary>
    ''' Evento B_Importar_Operacao_Contraria_Click!
    ''' </summary>
    Public Sub B_Importar_Operacao_Contraria_Click()

        ' The same Corporate test as Importar_Itens, shown here as a dialog focused on
        ' Importar_Operacao_Contraria instead of thrown.
        If Ambiente.Sistema.Instancia.Versao_ACP_Rodando = Ambiente.Versao_Shop.Corporate Then
            Exibir_Dialogo("Atenção", "Essa função é exclusiva para clientes Corporate / Corporate Plus.", Importar_Operacao_Contraria, False, Nothing)
            Exit Sub
        End If

        Buscar_Movimento_Tipo_Inverso()

    End Sub

#End Region

#Region "Interface_Tela_Edicao_Local"

    ''' <summary>
    ''' Procedimento para tratar quando a tela é do tipo Tela_Busca_Simples
    ''' </summary>
    Public Sub Configura(ByVal Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura

    End Sub

    ''' <summary>
    ''' Método principal para edição de linha, somente o dono da tela deve chamar esse método. Tratar somente a edição
    ''' </summary>
    Public Async Sub Editar(ByVal Valor_Localizar As Object, Optional ByVal Volta_Primeira_Aba As Boolean = True, Optional ByVal Procura_Codigo As Object = 0, Optional ByVal Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar

        ' Without a controller the call is a silent no-op, and not even Antes_Editar runs.
        If Me._Controlador_Movimento Is Nothing Then Exit Sub

        Call Antes_Editar(Valor_Localizar, Volta_Primeira_Aba, Procura_Codigo)

        ' Email permissions are created lazily, on the first edit only.
        If _Permissoes_Email Is Nothing Then
            _Permissoes_Email = Instanciar_Permissoes_Email()
        End If

        ' Captured before Editar_Ordem replaces the line: True when there was no line or the
        ' previous one had Status_Boleto True. It decides whether Verificar_Status_Boleto runs
        ' after loading.
        Dim Tentou = If(_Controlador_Movimento.Linha IsNot Nothing, _Controlador_Movimento.Linha.Status_Boleto = True, True)

        ' Every post-load step depends on this result; on failure only Antes_Editar has run.
        Dim Sucesso = Await Controlador_Movimento.Editar_Ordem(Valor_Localizar, Volta_Primeira_Aba, False, Procura_Codigo, True,, Usar_Ordem)

        If Sucesso Then
            If Ambiente.Sistema.Instancia.Versao_ACP_Rodando = Ambiente.Versao_Shop.Corporate Then
                Call Inicializa_Vinculo()
            End If

            ' Each commission sub-table detail still flagged as new makes its parent controller
            ' start a fresh line.
            For Each Detalhe_Sub_Tabela In Controlador_Movimento.Controlador_Vendedores_Comissoes.Linha.Controlador_Vendedores_Comissoes_Itens.Lista
                If Detalhe_Sub_Tabela.Linha_Nova Then Detalhe_Sub_Tabela.Controlador_Pai.Nova_Linha()
            Next

            ' The insurer's representative is loaded only for exit documents that have an
            ' insurance company.
            If Controlador_Movimento.Entrada_Saida_Enum = S9_Ambiente.Enumerador.Movimento.Tipo_Movimento.Saida And Controlador_Movimento.Linha.Companhia_Seguradora IsNot Nothing Then
                Call Controlador_Movimento.Controlador_Seguradora_Representante.Edita(Controlador_Movimento.Linha.Companhia_Seguradora)
            End If

            If Tentou Then
                Call Verificar_Status_Boleto()
            End If

            Atualiza_Status_Aba_Estoque_Efetivado()

            Call Depois_Editar()
            ' Depois_Editar runs before the recursive edit event, so subclass work is done before
            ' child controls react.
            Envia_Evento_Edicao_Recursiva(Me)

            ' Receipt handling runs only on the Mobile_Release version.
            If S9_Ambiente.Ambiente.Sistema.Instancia.Versao_ACP_Rodando = S9_Ambiente.Ambiente.Versao_Shop.Mobile_Release Then
                Call Zela_Recibo_Carregado()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Any item on the list lets only a superuser clear the screen; an empty list always allows it.
    ''' </summary>
    Public Overridable Function Permitir_Novo() As Boolean
        If Controlador_Movimento.Controlador_Itens.Lista.Count <> 0 Then
            If Not S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Superusuario Then
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Each guard that fails returns False before Novo_Base, leaving the current document
    ''' untouched. The order is permission, close confirmation, open fiscal coupon, checkout notice,
    ''' reset, focus, log.
    ''' </summary>
    Public Function Novo(Optional ByVal Verificar_DChecker As Boolean = False, Optional ByVal Novo_Codigo As Object = 0, Optional ByVal Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo
        If Not Permitir_Novo() Then Return False
        If Not Confirma_Fechar_Tela() Then Return False

        ' AndAlso keeps Acha1 from running for unsaved documents, whose Ordem is zero.
        If Controlador_Movimento.Linha.Ordem > 0 AndAlso Controlador_Movimento.Controlador_Documentos_Fiscais.Acha1(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.Cupom_Fiscal, Controlador_Movimento.Linha.Ordem) Then
            'Trabalha apenas com o ultimo cupom emitido, valida somente sobre ele
            If Not (Controlador_Movimento.Linha.Efetivado_Financeiro) Then
                ' An open coupon is cancelled only when finance is not effected; if cancelling
                ' fails, the screen is not cleared.
                If Not Cancela_Cupom_Fiscal_Se_Aberto() Then Return False
            End If
        End If

        If Not (Controlador_Movimento.Controlador_Checkout Is Nothing) Then
            ' The checkout is told which order is closing before Novo_Base replaces the line and
            ' its Ordem.
            Controlador_Movimento.Controlador_Checkout.Fechou_Movimento(Controlador_Movimento.Linha.Ordem)
        End If

        Call Novo_Base()
        Call Setar_Foco(Novo_Codigo, Ignorar_Foco)
        Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Operacionais, "Limpou a Tela", False, False)
        Return True
    End Function

    Protected Overridable Sub Novo_Base()

        ' The three started-process flags are reset before the new line, so no receiving, saving
        ' or stock run carries into the next document.
        _Iniciado_Receber = False
        _Iniciado_Gravacao = False
        _Iniciado_Estoque = False

        Controlador_Movimento.Nova_Linha()
        Aumentar_Aba(Abas_Movimento.Prod_Serv, False)

        Chama_Tela_Inicio_Limpar()

        ' The cash register is read from the old payment control before it is recreated.
        ' Ordem_Caixa_Padrao wins when nonzero: default 0 and detail 3 gives 3, default 2 gives 2.
        Dim Ordem_Caixa = CInt(Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Detalhe_Caixa.Valor_Salvar)

        Cria_UC_Recebimento_Pagamento(If(Controlador_Movimento.Ordem_Caixa_Padrao <> 0, Controlador_Movimento.Ordem_Caixa_Padrao, Ordem_Caixa))

        S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)

        ' All six stock and finance effectuation tabs are hidden, since a new document is in none
        ' of those states.
        Call Ocultar_Aba_Efetivacao(Conteudo_Estoque_Efetivado)
        Call Ocultar_Aba_Efetivacao(Conteudo_Estoque_Nao_Efetivado)
        Call Ocultar_Aba_Efetivacao(Conteudo_Estoque_Desefetivado)

        Call Ocultar_Aba_Efetivacao(Conteudo_Financ_Efetivado)
        Call Ocultar_Aba_Efetivacao(Conteudo_Financ_Nao_Efetivado)
        Call Ocultar_Aba_Efetivacao(Conteudo_Financ_Desefetivado)
    End Sub

    ''' <summary>
    ''' Overridable so subclasses can choose what the screen shows after clearing.
    ''' </summary>
    Protected Overridable Sub Chama_Tela_Inicio_Limpar()
        Chama_Tela_Inicio()
    End Sub
    ''' <summary>
    ''' Método para setar o foco (se caso aceitar) sobre campos / abas!
    ''' </summary>
    Public Sub Setar_Foco(Optional ByVal Valor_Localizar As Object = 0, Optional ByVal Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco
        ' Valor_Localizar 0 means a new document: focus goes to the start panel's customer when
        ' that panel exists, else to the next control in the product header. Any other value
        ' enlarges the products tab first.
        If Ignorar_Foco Then Exit Sub

        If Valor_Localizar = 0 Then
            If _UC_Movimento_Inicio IsNot Nothing Then
                _UC_Movimento_Inicio.Cliente.Focus()
            Else
                _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))
            End If
        Else
            Aumentar_Aba(Abas_Movimento.Prod_Serv, False)
            _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))
        End If

    End Sub

    ''' <summary>
    ''' Método para mover foco para o próximo controle de acordo com o FocusVisualStyle
    ''' </summary>
    Public Sub Mover_Foco_Proximo() Implements ITela_Movimento.Mover_Foco_Proximo

        Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

    End Sub

#End Region

#Region "Eventos Handole Novo Movimento"

    ''' <summary>
    ''' Only a blank-field error named "Série" marks the serial field and shows its dialog. Other
    ''' blank-field names match no Case, and any other exception shows its message focused on the
    ''' serial field.
    ''' </summary>
    Private Sub Controlador_Movimento_Serie_Linha_Ocorreu_Erro(ByVal ex As System.Exception) Handles _Controlador_Movimento.Serie_Linha_Ocorreu_Erro
        If TypeOf ex Is S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco Then
            Select Case CType(ex, S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco).Nome_Campo
                Case "Série"
                    _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Serie.Mensagem_Erro = ex.Message
                    Exibir_Dialogo("Atenção", ex.Message, _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Serie, False, Nothing)
            End Select
        Else
            Exibir_Dialogo("Atenção", ex.Message, _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Serie, False, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Blank-field errors for "Lote" and "Quantidade" each mark and focus their own field; any
    ''' other exception focuses the lot field.
    ''' </summary>
    Private Sub Controlador_Movimento_Lote_Linha_Ocorreu_Erro(ByVal ex As System.Exception) Handles _Controlador_Movimento.Lote_Linha_Ocorreu_Erro
        If TypeOf ex Is S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco Then

            Select Case CType(ex, S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco).Nome_Campo
                Case "Lote"
                    _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Lote.Mensagem_Erro = ex.Message
                    Exibir_Dialogo("Atenção", ex.Message, _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Lote, False, Nothing)

                Case "Quantidade"
                    _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Qtde.Mensagem_Erro = ex.Message
                    Exibir_Dialogo("Atenção", ex.Message, _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Qtde, False, Nothing)

            End Select
        Else
            Exibir_Dialogo("Atenção", ex.Message, _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Lote, False, Nothing)
        End If
    End Sub

    Private Sub B_Trocar_Usuario_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Trocar_Usuario.Click

        ' Without Corporate enabled the switch is refused before any warning is shown.
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Exibir_Dialogo("Atenção", S9_Ambiente.Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        ' When the temporary warning applies, the switch waits for the warning's Fechou event to
        ' run CallUserSwitch; otherwise it starts at once.
        If S9_Classes.Classe_Avisos_Temporarios_Funcionarios.Exibir_Funcao(S9_Classes.Classe_Avisos_Temporarios_Funcionarios.Avisos_Funcoes.Trocar_Usuario) Then

            Dim TelaInformativo = New Tela_Aviso_Temporario_Funcionario("Trocar Usuário", "Ao utilizar esta função o sistema fechará a tela de saídas, trocará de usuário e abrirá a tela novamente.", S9_Classes.Classe_Avisos_Temporarios_Funcionarios.Avisos_Funcoes.Trocar_Usuario, False)
            AddHandler TelaInformativo.Fechou, AddressOf CallUserSwitch

            S9_Funcoes.Modulo_Animacoes.Exibir_Tela(TelaInformativo, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        Else
            Chamar_Troca_Usuario()
        End If

    End Sub

    ''' <summary>
    ''' Overridable so subclasses can supply their own shortcut screen; the instance is kept in
    ''' Tela_Atalho, which the email routine checks.
    ''' </summary>
    Protected Overridable Sub Exibir_Tela_Atalho()
        Tela_Atalho = New Tela_Movimento_Atalho
        Tela_Atalho.Tela_Pai = Me
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela_Atalho, Tela_Raiz, Tela_Em_Si, True, 100, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

#End Region

#Region "ITela_Movimento"

    Public Sub Carregar_Copia_Movimento(ByVal Controlador_Novo_Movimento As S9_Classes.Classe_Movimento)

        ' Assigning the field used with Handles moves those event handlers to the new controller
        ' before the notifications below run.
        _Controlador_Movimento = Controlador_Novo_Movimento
        Envia_Propriedade_Alterada("Controlador_Movimento")
        Controlador_Movimento.Envia_Propriedade_Alterada("")
        ' Panels reconfigured with Me bind to the copy's controller; the product panel is done
        ' first, before the handlers and the payment control.
        _UC_Movimento_Prod_Serv.Configurar(Me)
        Mostra_Oculta_Efetivacao()
        Me.DataContext = Me
        Carregar_Handlers_Controlador_Movimento()
        Cria_UC_Recebimento_Pagamento(Controlador_Movimento.Ordem_Caixa_Padrao)
        Prepara_Aba_Financeiro()

        If Controlador_Movimento.Entrada_Saida_Enum = S9_Ambiente.Enumerador.Movimento.Tipo_Movimento.Saida AndAlso Not _UC_Endereco_Entrega Is Nothing Then
            _UC_Endereco_Entrega.Configurar(Me)
            ' The delivery address is refreshed unless its type is the customer's address list.
            If Controlador_Movimento.Controlador_Movimento_Entrega.Linha.Tipo_Endereco <> JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Tipos_Endereco_Entrega.Lista_de_enderecos_do_cliente) Then
                _UC_Endereco_Entrega.Controlador_Movimento_Entrega.Atualiza_Endereco()
            End If


        End If

        ' The entry's freight panel binds the controller it was given (Configurar): from now on, the copy's.
        If Not _UC_Frete_Entrada Is Nothing Then _UC_Frete_Entrada.Configurar(Me)

        _Detalhe_Resumo.DataContext = _Controlador_Movimento
        _Detalhe_Cliente.DataContext = _Controlador_Movimento
        ' Summary and customer details bind the new controller, while the product detail is
        ' cleared.
        _Detalhe_Prod_Serv.DataContext = Nothing

        ' Unlike Editar, permissions are always recreated here because the controller was
        ' replaced.
        _Permissoes_Email = Instanciar_Permissoes_Email()

        Aumentar_Aba(Abas_Movimento.Prod_Serv, False)

    End Sub

    Public Sub Setar_Foco_ProdServ()
        Aumentar_Aba(Abas_Movimento.Prod_Serv, True)
    End Sub

    Public Sub Enviar_Email() Implements ITela_Movimento.Enviar_Email
        B_Email_MouseUp()
    End Sub

#End Region

#Region "ITela_Pai_Menu_Fiscal"

    ''' <summary>
    ''' Evento Click para botão de email.
    ''' </summary>
    Public Sub B_Email_MouseUp()

        ' Email needs a saved or loaded document; a new line is refused with focus on the current
        ' tab.
        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Exit Sub
        End If

        Dim Principal As System.Windows.Controls.Grid = Tela_Raiz
        Dim Desabilitar As System.Windows.Controls.Grid = Tela_Em_Si

        ' The panel goes over the shortcut screen only when that screen is currently a child of
        ' Tela_Raiz, which differs from the Tela_Atalho_Troca_Aberta test used for swaps.
        If Not Tela_Atalho Is Nothing Then
            If Tela_Raiz.Children.Contains(Tela_Atalho) Then
                Principal = Tela_Atalho.Tela_Raiz
                Desabilitar = Tela_Atalho.Tela_Em_Si
            End If
        End If

        ' A new email panel is built on each call, from Me, and is not kept in a field.
        Dim _UC_Enviar_Email_Varios_Contatos = New UC_Movimento_Enviar_Email_Varios_Contatos(Me)

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_UC_Enviar_Email_Varios_Contatos, Principal, Desabilitar, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Operacionais, "Abriu Tela de Enviar Email", True, True)

    End Sub

    ''' <summary>
    ''' Evento Click para botão enviar ticket em PDF por email.
    ''' </summary>
    Public Sub Enviar_Ticket_PDF_Email() Implements ITela_Movimento.Enviar_Ticket_PDF_Email

        ' Delegates to the ticket PDF email routine, so the interface call behaves like its
        ' button.
        B_Ticket_PDF_Email_MouseUp()

    End Sub


#End Region

End Class
