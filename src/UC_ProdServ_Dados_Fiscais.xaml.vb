' Code-behind for a WPF panel of product fiscal data. It passes button, grid, menu and help-icon
' events on to the parent screen held in Tela_Pai and to that screen's Controlador_Produtos.
' Copying to all items takes two steps: the menu handler builds a confirmation Dialogo in a
' WithEvents field, and that field's Dialogo_Concluido handler runs the copy through
' Tela_Pai.Aguarda. Help popups and the selection screen keep Static locals so that a click while
' one is open opens nothing new. Every handler dereferences Tela_Pai, so it must be assigned
' before the panel raises events.
Imports System.Data.Entity
Imports S9_Funcoes
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRio_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados
Imports S9_Classes
Imports System.Threading

Partial Public Class ProdServFiscalPanel

#Region "Propriedades"

    ''' <summary>
    ''' Supplies the root and own screen, the product controller, the save button, DChecker and the
    ''' Aguarda helper that the handlers below use.
    ''' </summary>
    Public Property Tela_Pai As Tela_ProdServ

    ''' <summary>
    ''' Declared WithEvents so that assigning a new Dialogo here wires it to the Dialogo_Concluido
    ''' handler; it is reset to Nothing once the answer is handled.
    ''' </summary>
    WithEvents _Dialogo_Copiar_Todos_CST As Dialogo
    ''' <summary>
    ''' Passed to the copy routine for the duration of the copy and set back to Nothing in the
    ''' success callback.
    ''' </summary>
    Private _Espera_Circular_Copiar_CST As Espera_Circular

#End Region

#Region "Eventos"
    Private Sub Button_Incluir_Arquivo_FCI_Click(sender As Object, e As RoutedEventArgs) Handles Button_Incluir_Arquivo_FCI.Click
        ' Forces the parent's DChecker to load before the current product row is flagged for
        ' external FCI generation.
        Tela_Pai.DChecker.Forcar_Carregar(True)
        Tela_Pai.Controlador_Produtos.Linha.Gerar_FCI_Externo = True
    End Sub

    Private Sub DataGrid_Codigo_Natureza_Receita_Concluiu_Edicao(Item_Selecionado As Object, Coluna As JaltaRioControls.JaltaRioDataGridColumn) Handles DataGrid_Codigo_Natureza_Receita.Concluiu_Edicao
        ' Any completed edit in the revenue-nature code grid enables the parent's save button; the
        ' test avoids setting it again when it is already enabled.
        If Tela_Pai.B_Gravar.IsEnabled = False Then
            Tela_Pai.B_Gravar.IsEnabled = True
        End If
    End Sub

    Private Sub Busca_Mensagem_Nota_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Mensagem_Nota.Clicou_Lupa

        ' Opens the note-message search with the text already typed in Busca_Mensagem_Nota and
        ' passes that control along, with a margin of 200 at the sides and 70 at the top and
        ' bottom.
        Tela_Pai.Controlador_Produtos.Detalhe_Mensagens_Nota.Selecionar(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si,
                                                                  "Mensagens para Nota - Busca", Medicamento,
                                                                  Nothing, Busca_Mensagem_Nota.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                                  New Thickness(200, 70, 200, 70),
                                                                  Busca_Mensagem_Nota, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub B_Ajuda_Codigo_Nat_Receita_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Codigo_Nat_Receita.MouseUp

        ' The Static local keeps the popup across clicks. A new one is built only when none exists
        ' yet or the last one reports Fechado, so clicking while help is open does nothing. Every
        ' help icon below follows the same pattern.
        Static Ajuda As Ajuda_Codigo_Nat_Receita

        If Ajuda Is Nothing OrElse Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then

            Ajuda = New Ajuda_Codigo_Nat_Receita

            Ajuda.Mostrar(Me, B_Ajuda_Codigo_Nat_Receita)

        End If
    End Sub

#Region "Menu Copiar Todos CST"

    ''' <summary>
    ''' Any answer other than "Sim" skips the copy, and in every case the dialog field is cleared at
    ''' the end.
    ''' </summary>
    Private Async Sub _Dialogo_Copiar_Todos_CST_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Copiar_Todos_CST.Dialogo_Concluido

        If e.Botao_Clicado = "Sim" Then

            ' Aguarda processado em thread
            Tela_Pai.Aguarda.InvokeAsync(Sub()
                                             ' The first lambda copies the codes to all items
                                             ' using the wait helper and the spinner field. The
                                             ' second shows the success message, returning focus
                                             ' to Combo_Copiar_Permissoes_Opcoes.
                                             Tela_Pai.Controlador_Produtos.Copiar_Todos_Codigo_Natureza_Receita(Tela_Pai.Aguarda, _Espera_Circular_Copiar_CST)
                                         End Sub,
                                         Sub()
                                             S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                                    "Atenção", "Códigos de Natureza da Receita copiados com sucesso.",
                                                    Estilo_Botao:="Estilo_Botao_Padrao_Dialogo", Botao_Cancelar:="Não", Controle_Foco:=Combo_Copiar_Permissoes_Opcoes)
                                             ' The spinner reference is dropped only on this
                                             ' success path.
                                             _Espera_Circular_Copiar_CST = Nothing

                                         End Sub,
                                             Nothing,
                                             Nothing)
        End If

        ' Zera o Dialog pra liberar da memoria
        _Dialogo_Copiar_Todos_CST = Nothing

    End Sub

#End Region


    ''' <summary>
    ''' Only builds the dialog; the answer arrives later through Dialogo_Concluido. The "Sim"
    ''' caption here must stay identical to the string compared in that handler, or the copy never
    ''' runs.
    ''' </summary>
    Private Sub TextBlock_Copiar_Todos_Codigo_Nat_Rec() Handles MenuItem_Copiar_Todos.MouseDown

        ' Captions and styles are parallel arrays: "Sim" gets Estilo_Botao_Apagar and "Não" gets
        ' Estilo_Botao_Busca.
        _Dialogo_Copiar_Todos_CST = New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                                "Atenção",
                                                "Ao iniciar a cópia dos Códigos de Natureza da Receita para todos os itens, o processo levará alguns minutos e não poderá ser interrompido. Deseja continuar?",
                                                New String() {"Sim", "Não"},
                                                New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                False, "Não", Tamanhos_Dialogo_Modal.Tamanho_Normal, Nothing, Combo_Copiar_Permissoes_Opcoes, False, "", True, False)

    End Sub

    Private Sub TextBlock_Copiar_Alguns_Codigo_Nat_Rec() Handles MenuItem_Copiar_Alguns.MouseDown

        ' The Static flag lasts across clicks and blocks a second selection screen. Only the
        ' Unloaded handler clears it, so the menu item stays inert until that screen unloads.
        Static Tela_Selecao_Cod_Serv_Muni_Aberta As Boolean = False

        If Tela_Selecao_Cod_Serv_Muni_Aberta = False Then

            Tela_Selecao_Cod_Serv_Muni_Aberta = True

            ' Generic filter-and-selection screen over revenue-nature records, set up with the
            ' three search toggles and their labels from the product configuration.
            Dim UC_Selecao As New UC_ProdServ_Filtro_Selecao(Of Classe_ProdServ_Nat_Rec)(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Copiar Código de Natureza da Receita",
                                                  Tela_Pai.Controlador_Produtos.Controlador_Nat_Rec,
                                                  Tela_Pai.Controlador_Produtos.Configuracao.USAR_PESQUISA1, Tela_Pai.Controlador_Produtos.Configuracao.USAR_PESQUISA2, Tela_Pai.Controlador_Produtos.Configuracao.USAR_PESQUISA3,
                                                  Tela_Pai.Controlador_Produtos.Configuracao.PESQUISA_1, Tela_Pai.Controlador_Produtos.Configuracao.PESQUISA_2, Tela_Pai.Controlador_Produtos.Configuracao.PESQUISA_3, Combo_Copiar_Permissoes_Opcoes)

            ' Re-arms the menu item once the selection screen leaves the visual tree.
            AddHandler UC_Selecao.Unloaded, Sub()
                                                Tela_Selecao_Cod_Serv_Muni_Aberta = False
                                            End Sub

            AddHandler UC_Selecao.Terminou_Filtro, Sub()

                                                   End Sub

            ' Shows the selection screen over the parent through the animation module.
            Modulo_Animacoes.Exibir_Tela(UC_Selecao, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        End If

    End Sub

    ''' <summary>
    ''' Same single-popup pattern, for the medicines help.
    ''' </summary>
    Private Sub B_Ajuda_Medicamentos_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Medicamentos.MouseUp

        Static Ajuda As Ajuda_Medicamentos_ProdServ

        If Ajuda Is Nothing OrElse Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then

            Ajuda = New Ajuda_Medicamentos_ProdServ

            Ajuda.Mostrar(Me, B_Ajuda_Medicamentos)

        End If
    End Sub

    ''' <summary>
    ''' Same single-popup pattern, for the note-message help.
    ''' </summary>
    Private Sub B_Ajuda_Mensagem_Nota_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Mensagem_Nota.MouseUp

        Static Ajuda As Ajuda_Mensagem_Nota_ProdServ

        If Ajuda Is Nothing OrElse Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then

            Ajuda = New Ajuda_Mensagem_Nota_ProdServ

            Ajuda.Mostrar(Me, B_Ajuda_Mensagem_Nota)

        End If
    End Sub
    ''' <summary>
    ''' Same single-popup pattern, for the ANP products help.
    ''' </summary>
    Private Sub B_Ajuda_Produtos_ANP_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Produtos_ANP.MouseUp

        Static Ajuda As Ajuda_ProdServ_Produtos_ANP

        If Ajuda Is Nothing OrElse Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then

            Ajuda = New Ajuda_ProdServ_Produtos_ANP

            Ajuda.Mostrar(Me, B_Ajuda_Produtos_ANP)

        End If
    End Sub

    Private Sub Mensagem_Nota_Adicionar_Click(sender As Object, e As RoutedEventArgs) Handles Mensagem_Nota_Adicionar.Click

        ' Forces DChecker to load before the basic registration form for note messages opens on
        ' the controller.
        Tela_Pai.DChecker.Forcar_Carregar(True)

        Tela_Pai.Controlador_Produtos.Detalhe_Mensagens_Nota.Cadastro_Basico(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, New UC_Cadastro_Mensagem_Nota,
                                                                             "Mensagens para Nota", Medicamento, 20, False, Nothing, 0)
    End Sub

    Private Sub Codigo_ANP_PreviewTextInput(sender As Object, e As Input.TextCompositionEventArgs) Handles Codigo_ANP.PreviewTextInput
        ' An empty result from Verifica_Tecla_Integer marks the keystroke as handled, so the
        ' character never reaches Codigo_ANP. A pasted value does not pass through this check.
        If Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Same single-popup pattern, for the FCI help.
    ''' </summary>
    Private Sub B_Ajuda_FCI_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_FCI.MouseUp

        Static Ajuda As Ajuda_ProdServ_FCI

        If Ajuda Is Nothing OrElse Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then

            Ajuda = New Ajuda_ProdServ_FCI

            Ajuda.Mostrar(Me, B_Ajuda_FCI)

        End If
    End Sub

    ''' <summary>
    ''' Same single-popup pattern, for the imported-content value help.
    ''' </summary>
    Private Sub B_Ajuda_FCI_Conteudo_Importado_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_FCI_Conteudo_Importado.MouseUp

        Static Ajuda As Ajuda_ProdServ_Valor_Conteudo_Importado

        If Ajuda Is Nothing OrElse Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then

            Ajuda = New Ajuda_ProdServ_Valor_Conteudo_Importado

            Ajuda.Mostrar(Me, B_Ajuda_FCI_Conteudo_Importado)

        End If
    End Sub

#End Region

End Class
