' Code-behind for a WPF user control bound to one movimento item. It lets the user look up,
' register and bulk-copy that item's product and service CFOP codes. Lookups and registrations go
' through the item's Detalhe_CFOP_Prod_NF or Detalhe_CFOP_Serv_NF object, using screens reached
' through Tela_Pai. After a lookup, a handler on the detail's Valor_SalvarChanged copies its
' values into the item's Linha_Banco_Dados row, and two hash sets keep that handler to one
' subscription per item. The copy buttons ask for a yes/no confirmation, then push the current
' item's CFOP to every entry item on the parent screen.
Imports System.Windows.Controls.Control
Imports S9_Telas.UC_Movimento_Verificar_Impostos_XML
Imports S9_Classes
Imports S9_Classes.Extensoes

Public Class UC_Movimento_Verificar_Impostos_XML_Outros

    ''' <summary>
    ''' Resolved lazily: the first Get walks up the visual tree for the enclosing
    ''' VerificarImpostosXml and caches it. A Nothing result is not cached, so a later read searches
    ''' again. A Set replaces the lookup.
    ''' </summary>
    Public Property Tela_Pai As VerificarImpostosXml
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of S9_Telas.VerificarImpostosXml)(Me, Nothing)
            End If
            Return Me._Tela_Pai
        End Get
        Set(ByVal value As VerificarImpostosXml)
            Me._Tela_Pai = value
        End Set
    End Property
    Dim _Tela_Pai As S9_Telas.VerificarImpostosXml

    ''' <summary>
    ''' Items whose Valor_SalvarChanged handler is already attached. HashSet.Add returns False for a
    ''' repeat, so reopening the lookup on the same item does not stack handlers that would each
    ''' write the row.
    ''' </summary>
    Private ReadOnly _CFOP_Prod_Ligados As New System.Collections.Generic.HashSet(Of Movimento_Item_Entrada)
    ''' <summary>
    ''' Same once-only guard for the service CFOP handler, keyed by Movimento_Item.
    ''' </summary>
    Private ReadOnly _CFOP_Serv_Ligados As New System.Collections.Generic.HashSet(Of Movimento_Item)

    Private Sub CFOP_Clicou_Lupa(sender As System.Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles CFOP.Clicou_Lupa

        Dim _Movimento_Item_Entrada As Movimento_Item_Entrada = DataContext

        ' With no bound item there is nothing to look up or subscribe to.
        If _Movimento_Item_Entrada Is Nothing Then Exit Sub

        ' Opens the CFOP search, seeded with the text in the CFOP box and tied to the CFOP
        ' control. The handler below reads the outcome back from Detalhe_CFOP_Prod_NF.
        _Movimento_Item_Entrada.Detalhe_CFOP_Prod_NF.Selecionar(Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, "CFOP - Busca", Me.FCI, Nothing, CFOP.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, CFOP, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Busca, Nothing, 0, True, True, True, "")
        
        If _CFOP_Prod_Ligados.Add(_Movimento_Item_Entrada) Then
        ' The lambda captures this item, so each subscription writes only into its own row.
        ' CFOP_NF gets the same key as Codigo_CFOP_Prod_NF.
        AddHandler _Movimento_Item_Entrada.Detalhe_CFOP_Prod_NF.Valor_SalvarChanged, Sub()
                                                                                        _Movimento_Item_Entrada.Linha_Banco_Dados.Ordem_CFOP_Prod_NF = _Movimento_Item_Entrada.Detalhe_CFOP_Prod_NF.Valor_Salvar
                                                                                        _Movimento_Item_Entrada.Linha_Banco_Dados.Nome_CFOP_Prod_NF = _Movimento_Item_Entrada.Detalhe_CFOP_Prod_NF.Valor_Detalhe
                                                                                        _Movimento_Item_Entrada.Linha_Banco_Dados.Codigo_CFOP_Prod_NF = _Movimento_Item_Entrada.Detalhe_CFOP_Prod_NF.Valor_Chave
                                                                                        _Movimento_Item_Entrada.Linha_Banco_Dados.CFOP_NF = _Movimento_Item_Entrada.Detalhe_CFOP_Prod_NF.Valor_Chave

                                                                                    End Sub
        End If


    End Sub

    Private Sub CFOP_Serv_Clicou_Lupa(sender As System.Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles CFOP_Serv.Clicou_Lupa

        Dim Movimento_Item As Movimento_Item = DataContext

        If Movimento_Item Is Nothing Then Exit Sub

        ' Service variant of the search, seeded from the CFOP_Serv box.
        Movimento_Item.Detalhe_CFOP_Serv_NF.Selecionar(Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, "CFOP - Busca", Me.FCI, Nothing, CFOP_Serv.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, CFOP_Serv, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Busca, Nothing, 0, True, True, True, "")
        
        ' Subscribed on the first lookup for this item and kept for every later change. CFOP_NF
        ' here takes the service key.
        If _CFOP_Serv_Ligados.Add(Movimento_Item) Then
        AddHandler Movimento_Item.Detalhe_CFOP_Serv_NF.Valor_SalvarChanged, Sub()
                                                                                Movimento_Item.Linha_Banco_Dados.Ordem_CFOP_Serv_NF = Movimento_Item.Detalhe_CFOP_Serv_NF.Valor_Salvar
                                                                                Movimento_Item.Linha_Banco_Dados.Nome_CFOP_Serv_NF = Movimento_Item.Detalhe_CFOP_Serv_NF.Valor_Detalhe
                                                                                Movimento_Item.Linha_Banco_Dados.Codigo_CFOP_Serv_NF = Movimento_Item.Detalhe_CFOP_Serv_NF.Valor_Chave
                                                                                Movimento_Item.Linha_Banco_Dados.CFOP_NF = Movimento_Item.Detalhe_CFOP_Serv_NF.Valor_Chave

                                                                            End Sub
        End If


    End Sub

    Private Sub Adicionar_CFOP_Prod_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Adicionar_CFOP_Prod.Click

        Dim _Movimento_Item_Entrada As Movimento_Item_Entrada = DataContext

        If _Movimento_Item_Entrada Is Nothing Then Exit Sub

        ' Opens a basic registration form titled CFOP through the item's product CFOP detail.
        _Movimento_Item_Entrada.Detalhe_CFOP_Prod_NF.Cadastro_Basico(Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, New S9_Utilitarios_Dados.UC_Cadastro_Basico_Inativo_Sem_Proximo_Codigo, "CFOP", FCI, 20, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, 0)

    End Sub

    Private Sub Adicionar_CFOP_Serv_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Adicionar_CFOP_Serv.Click

        Dim _Movimento_Item_Entrada As Movimento_Item_Entrada = DataContext

        If _Movimento_Item_Entrada Is Nothing Then Exit Sub

        ' Same form, but through the service CFOP detail of the bound entry item.
        _Movimento_Item_Entrada.Detalhe_CFOP_Serv_NF.Cadastro_Basico(Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, New S9_Utilitarios_Dados.UC_Cadastro_Basico_Inativo_Sem_Proximo_Codigo, "CFOP", FCI, 20, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, 0)

    End Sub

    Private Async Sub Copiar_Para_Todos_CFOP_NF_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Copiar_Para_Todos_CFOP_NF.Click

        ' The cast requires a bound Movimento_Item_Entrada. The key is captured before awaiting
        ' the dialog.
        Dim _movimento_item = CType(Me.DataContext, S9_Classes.Movimento_Item_Entrada)

        Dim CFOP_Escolhido = _movimento_item.Detalhe_CFOP_Prod_NF.Valor_Chave

        ' Any answer other than Sim cancels without changing any item.
        If Await Me.Tela_Pai.Tela_Pai.Tela_Raiz.Dialogo(Me.Tela_Pai.Tela_Pai.Tela_Em_Si, "Confirme!", "Realmente deseja alterar TODOS os Itens de entrada com o CFOP " & Me.CFOP_Nome.Text & "?", S9_Com_Dialogo.Botoes_Dialogo.Sim_Nao) <> S9_Com_Dialogo.Botao_Dialogo_Escolhido.Sim Then Exit Sub

        ' Walks every entry item in the screen's Classe_Movimento_Entrada_Tela_Entrada, including
        ' the current one.
        For Each _Movimento_Item_Todos In CType(Me.Tela_Pai.Tela_Pai.Tela_Em_Si.DataContext, S9_Classes.Classe_Movimento_Entrada_Tela_Entrada).Movimento_Item_Entrada

            ' IsNot tests reference identity rather than value equality, so only items that do not
            ' hold that same key object are reselected.
            If _Movimento_Item_Todos.Detalhe_CFOP_Prod_NF.Valor_Chave IsNot CFOP_Escolhido Then

                ' This shorter Selecionar overload receives the chosen key directly instead of
                ' text typed in a box.
                _Movimento_Item_Todos.Detalhe_CFOP_Prod_NF.Selecionar(Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, "CFOP - Busca", Nothing, True, CFOP_Escolhido)
                
            End If

        Next

    End Sub

    Private Async Sub Copiar_Para_Todos_CFOP_Serv_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Copiar_Para_Todos_CFOP_Serv.Click

        ' Service variant: the key comes from Detalhe_CFOP_Serv_NF of the bound Movimento_Item.
        Dim _movimento_item = CType(Me.DataContext, S9_Classes.Movimento_Item)

        Dim CFOP_Escolhido = _movimento_item.Detalhe_CFOP_Serv_NF.Valor_Chave

        If Await Me.Tela_Pai.Tela_Pai.Tela_Raiz.Dialogo(Me.Tela_Pai.Tela_Pai.Tela_Em_Si, "Confirme!", "Realmente deseja alterar TODOS os Itens de entrada com o CFOP " & Me.CFOP_Nome_Serv.Text & "?", S9_Com_Dialogo.Botoes_Dialogo.Sim_Nao) <> S9_Com_Dialogo.Botao_Dialogo_Escolhido.Sim Then Exit Sub

        ' The service CFOP is still applied across the Movimento_Item_Entrada collection.
        For Each _Movimento_Item_Todos In CType(Me.Tela_Pai.Tela_Pai.Tela_Em_Si.DataContext, S9_Classes.Classe_Movimento_Entrada_Tela_Entrada).Movimento_Item_Entrada

            If _Movimento_Item_Todos.Detalhe_CFOP_Serv_NF.Valor_Chave IsNot CFOP_Escolhido Then

                ' Reselects the service detail with the chosen key, leaving the product CFOP
                ' untouched.
                _Movimento_Item_Todos.Detalhe_CFOP_Serv_NF.Selecionar(Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, "CFOP - Busca", Nothing, True, CFOP_Escolhido)

            End If

        Next

    End Sub
End Class
