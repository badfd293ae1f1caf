' Edits one fractioning row of the product open in the parent screen. The user types a product
' code, which is checked when the box loses focus, or picks one in a search window, which is
' checked when the search ends. Both paths require a simple-type product other than the one being
' edited, with at least as many decimal places, and write its Ordem, Codigo and Nome into
' Controlador_Fracionamento.Linha. If Lista already holds a fractioning for that product, Acha1 is
' called with its Ordem. Saving runs through Button_Gravar's Valida_Gravacao, which persists the
' row, syncs Lista and writes a log. DChecker tracks edits and enables or disables the save
' button.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Excecao
Imports S9_Utilitarios_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls

Public Class UC_ProdServ_Fracionamento_Novo

    ''' <summary>
    ''' Declared WithEvents so Pesquisa_Prod_Terminou_Pesquisa handles its Terminou_Pesquisa. A new
    ''' instance is assigned on every magnifier click, and reassigning a WithEvents field moves that
    ''' handler to the new window.
    ''' </summary>
    Private WithEvents _Pesquisa_Prod_Serv As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)
    ''' <summary>
    ''' Watches Tela_em_Si, which is set in Loaded, and raises DirtyChanged, which drives
    ''' Button_Gravar.IsEnabled. It is restarted each time Linha is reset, matched to an existing
    ''' row, or saved.
    ''' </summary>
    Public WithEvents DChecker As New S9_DirtyChecker.DirtyChecker

    ''' <summary>
    ''' Must be set before the control loads or receives input, because every handler reads
    ''' Tela_Pai.Controlador_Produtos and Loaded binds the control to it.
    ''' </summary>
    Public Property Tela_Pai As Tela_ProdServ


    ''' <summary>
    ''' Builds a fresh search window on each click with a new filter and additional-text control, so
    ''' no settings carry over from an earlier search.
    ''' </summary>
    Private Sub TextBox_Codigo_Produto_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles TextBox_Codigo_Produto.Clicou_Lupa
        _Pesquisa_Prod_Serv = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)("Produtos e Serviços - Busca", {"Busca_Simples_ProdServ", "Busca_Media_ProdServ", "Busca_Completa_ProdServ"}, "", "", "Nome", New Tela_ProdServ_Busca_Filtro, Nothing, Nothing, False, False, New UC_ProdServ_Filtro_Texto_Adicional, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Completa, New Classe_ProdServ(False, False), Nothing, Nothing, "", Nothing)

        'Como estamos fracionando, não podemos permitir que este produto seja o mesmo do produto que está sendo fracionado.
        _Pesquisa_Prod_Serv.Controlador.Ordem_Produto_Ignorar = Tela_Pai.Controlador_Produtos.Linha.Ordem

        ' The simple-type check in Pesquisa_Prod_Terminou_Pesquisa still rejects any non-simple
        ' product the user picks, whatever these filter flags let through.
        With _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro
            .Permitir_Servico = False
            .Tipo_Serie = False
            .Tipo_Servico = False
            .Tipo_Grade = False
            .Tipo_Lote = False
            .Tipo_Edicao = False
            .Registros_Pagina = 3
        End With

        ' The lambda is attached only to this window instance. Switching to the full template
        ' turns on photo search and runs the search again so the photos load.
        AddHandler _Pesquisa_Prod_Serv.Alterou_Template, Sub(send, Nome_Template)
                                                             If Nome_Template = "Busca_Completa_ProdServ" Then
                                                                 _Pesquisa_Prod_Serv.Controlador.Pesquisar_Fotos = True
                                                                 _Pesquisa_Prod_Serv.Buscar_Clicou_Lupa()
                                                             End If
                                                         End Sub

        ' The typed code is passed as the starting search text, and TextBox_Qtde_Produto is passed
        ' alongside it. The chosen product is handled in Pesquisa_Prod_Terminou_Pesquisa, not
        ' here.
        _Pesquisa_Prod_Serv.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_em_Si, TextBox_Qtde_Produto, TextBox_Codigo_Produto.Text, New Thickness(10), TextBox_Codigo_Produto, False, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Example: an empty box or "0" clears the three fractioned-product fields of Linha and returns
    ''' without any lookup.
    ''' </summary>
    Private Sub TextBox_Codigo_Produto_LostFocus(sender As Object, e As RoutedEventArgs) Handles TextBox_Codigo_Produto.LostFocus
        'Talvez ache o produto logo ao entrar na tela.
        If TextBox_Codigo_Produto.Text = String.Empty Or TextBox_Codigo_Produto.Text = "0" Then
            Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Linha.Ordem_Prod_Serv_Fracionado = 0
            Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Linha.Codigo_Prod_Serv_Fracionado = ""
            Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Linha.Nome_Prod_Serv_Fracionado = ""
            Exit Sub
        End If

        ' LostFocus is raised after keyboard focus has already moved. If the user left the box to
        ' press Voltar or Novo, the lookup is skipped so no validation dialog blocks those
        ' buttons.
        If Keyboard.FocusedElement IsNot Nothing Then
            If TypeOf (Keyboard.FocusedElement) Is Button Then
                If Keyboard.FocusedElement.Equals(Button_Voltar) Then
                    Exit Sub
                ElseIf Keyboard.FocusedElement.Equals(Button_Novo) Then
                    Exit Sub
                End If
            End If
        End If

        Dim Informado As String = TextBox_Codigo_Produto.Text
        Dim Retorno As Funcoes_Util_Dados.Retorno_Encontra_Produto = Nothing

        Try
            ' The returned Ordem, Codigo, Nome, Tipo and decimal places feed every check below.
            Retorno = Funcoes_Util_Dados.Encontra_Produto(Informado, 0, False, False, Nothing)

            ' Linha is cleared both for a zero Ordem and for a non-simple type. The dialog appears
            ' only when a type came back, so a zero Ordem with no type clears the fields silently.
            If Retorno.Ordem = 0 OrElse Retorno.Tipo <> Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Simples) Then

                Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Linha.Ordem_Prod_Serv_Fracionado = 0
                Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Linha.Codigo_Prod_Serv_Fracionado = ""
                Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Linha.Nome_Prod_Serv_Fracionado = ""

                If Retorno.Tipo <> Nothing AndAlso Retorno.Tipo <> Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Simples) Then
                    Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Não é possível fracionar um produto quando o produto em que será fracionado é do tipo " & Ex_Enumeradores.Ler_Nome(Ex_Enumeradores.Ler_Item(Of Enumerador.Tipos_Prod_Serv, String)(Retorno.Tipo, False)).ToLower & ".", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, TextBox_Codigo_Produto, Nothing, "", TextAlignment.Center, False, True, False)
                End If

                Exit Sub
            End If


            ' Comparing codes with the parent's current product prevents fractioning a product
            ' into itself. Nova_Linha with the parent's Ordem resets the whole row, not just the
            ' three fields.
            If Tela_Pai.Controlador_Produtos.Linha.Codigo = Retorno.Codigo Then
                Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Nova_Linha(Tela_Pai.Controlador_Produtos.Linha.Ordem)

                Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_em_Si, "Atenção", "Não é possível fracionar um produto nele mesmo.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, TextBox_Codigo_Produto, Nothing, "", TextAlignment.Center, False, True, False)
                Exit Sub
            End If

            ' The edited product's decimal places must not exceed the chosen product's. Example:
            ' the parent allows 3 and the chosen product allows 2, so 3 > 2 is rejected. If the
            ' parent allows 2 and the chosen product allows 3, the product is accepted.
            If Tela_Pai.Controlador_Produtos.Linha.Qtde_Fracionada_Casas_Decimais > Retorno.Qtde_Fracionada_Casas_Decimais Then
                Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Nova_Linha(Tela_Pai.Controlador_Produtos.Linha.Ordem)

                Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_em_Si, "Atenção", "Não é possível fracionar um produto quando o produto fracionado aceita quantidade com menos casas decimais.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, TextBox_Codigo_Produto, Nothing, "", TextAlignment.Center, False, True, False)
                Exit Sub
            End If

        Catch ex As Excecoes.Movimento.Codigo_Incompleto_Grade
            'Aqui vou jogar a exceção do que não for do tipo 0.
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Não é possível fracionar um produto quando o produto em que será fracionado é do tipo grade.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, TextBox_Codigo_Produto, Nothing, "", TextAlignment.Center, False, True, False)

            ' Linha is left as it was. The dialog receives TextBox_Codigo_Produto as its focus
            ' target, so the user is sent back to the code.
            Exit Sub

        Catch ex As Exception
            'Caso for informado um código que nao existe o método Encontra Produto estoura erro.

            'Gambiarra: limpando a ordem para caso informe codigo invalido ,nao de erro dizendo que esta tendo conflito entre itens
            Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Linha.Ordem_Prod_Serv_Fracionado = 0
            ' Clearing Ordem_Prod_Serv_Fracionado to 0 means the duplicate lookup at the end of
            ' this method never runs for an invalid code.
            Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Linha.Codigo_Prod_Serv_Fracionado = ""
            Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Linha.Nome_Prod_Serv_Fracionado = ""

            Exit Sub
        End Try

        ' Reached only when every check passed.
        Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Linha.Ordem_Prod_Serv_Fracionado = Retorno.Ordem
        Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Linha.Codigo_Prod_Serv_Fracionado = Retorno.Codigo
        Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Linha.Nome_Prod_Serv_Fracionado = Retorno.Nome

        ' FirstOrDefault on Integer yields 0 when no row matches, so Achou > 0 means a fractioning
        ' for this product already exists. Example: Lista holds Ordem 7 fractioning product 42.
        ' Typing product 42's code gives Achou = 7, so Acha1(7) is called and DChecker restarts
        ' from that row.
        Dim Achou As Integer = (From Fracionamento As View_Prod_Serv_Fracionamento In Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Lista
                                Where Fracionamento.Ordem_Prod_Serv_Fracionado = Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Linha.Ordem_Prod_Serv_Fracionado
                                Select Fracionamento.Ordem).FirstOrDefault

        If Achou > 0 Then
            Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Acha1(Achou)
            DChecker.Start()
        End If
    End Sub

    ''' <summary>
    ''' Same rules as the LostFocus path, applied to the entity picked in the search. Cancelling
    ''' leaves Linha untouched.
    ''' </summary>
    Private Sub Pesquisa_Prod_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Prod_Serv) Handles _Pesquisa_Prod_Serv.Terminou_Pesquisa
        If Cancelado = True Then
            Exit Sub
        End If

        ' The product itself cannot come back from the search because of Ordem_Produto_Ignorar, so
        ' only the type and the decimal places are checked here.
        If Entidade_Selecionada.Tipo <> Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Simples) Then
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Não é possível fracionar um produto quando o produto em que será fracionado é do tipo " & Ex_Enumeradores.Ler_Nome(Ex_Enumeradores.Ler_Item(Of Enumerador.Tipos_Prod_Serv, String)(Entidade_Selecionada.Tipo, False)).ToLower & ".", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, TextBox_Codigo_Produto, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub
        End If

        If Tela_Pai.Controlador_Produtos.Linha.Qtde_Fracionada_Casas_Decimais > Entidade_Selecionada.Qtde_Fracionada_Casas_Decimais Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_em_Si, "Atenção", "Não é possível fracionar um produto quando o produto fracionado aceita quantidade com menos casas decimais.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, TextBox_Codigo_Produto, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If


        Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Linha.Ordem_Prod_Serv_Fracionado = Entidade_Selecionada.Ordem
        ' This path also copies the chosen product's decimal places into Casas_Decimais.
        Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Linha.Casas_Decimais = Entidade_Selecionada.Qtde_Fracionada_Casas_Decimais
        Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Linha.Codigo_Prod_Serv_Fracionado = Entidade_Selecionada.Codigo
        Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Linha.Nome_Prod_Serv_Fracionado = Entidade_Selecionada.Nome

        ' Same duplicate lookup as in TextBox_Codigo_Produto_LostFocus.
        Dim Achou As Integer = (From Fracionamento As View_Prod_Serv_Fracionamento In Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Lista
                                Where Fracionamento.Ordem_Prod_Serv_Fracionado = Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Linha.Ordem_Prod_Serv_Fracionado
                                Select Fracionamento.Ordem).FirstOrDefault

        If Achou > 0 Then
            Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Acha1(Achou)
            DChecker.Start()
        End If
    End Sub

    ''' <summary>
    ''' Escape also calls this method. If the user declines to discard unsaved changes, the screen
    ''' stays open.
    ''' </summary>
    Private Sub Button_Voltar_Click() Handles Button_Voltar.Click

        If DChecker.Confirma_Cancelar_Alteracoes(Button_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then
            Exit Sub
        End If


        ' After hiding, focus moves to Button_Adiciona_Fracionado. The CType requires the parent's
        ' Aba_Fracionamento to host a ProductFractionView, otherwise it throws
        ' InvalidCastException.
        Ocultar_Tela(Me, 300, 0, True, Sub() CType(Tela_Pai.Aba_Fracionamento.UserControl, ProductFractionView).Button_Adiciona_Fracionado.Focus(), False, Nothing)
    End Sub

    ''' <summary>
    ''' F5 also calls this method, and it asks for the same confirmation as Voltar before replacing
    ''' the row.
    ''' </summary>
    Private Sub Button_Novo_Click() Handles Button_Novo.Click
        If DChecker.Confirma_Cancelar_Alteracoes(Button_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then
            Exit Sub
        End If


        ' Pausing keeps the row reset and the cleared error messages from counting as user edits.
        ' Start then takes the blank row as the new starting point.
        DChecker.Pausado = True

        Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Nova_Linha(Tela_Pai.Controlador_Produtos.Linha.Ordem)

        Funcoes.Limpa_Mensagens_Erro(Me)
        TextBox_Codigo_Produto.Focus()

        DChecker.Start()
    End Sub

    ''' <summary>
    ''' Button_Gravar is enabled only while there are unsaved changes, and the F2 shortcut checks
    ''' that same IsEnabled.
    ''' </summary>
    Private Sub DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles DChecker.DirtyChanged
        Button_Gravar.IsEnabled = e.Dirty
    End Sub

    ''' <summary>
    ''' Each shortcut marks the key handled and acts only when its button is enabled, so a disabled
    ''' button also blocks its key.
    ''' </summary>
    Private Sub UC_ProdServ_Fracionamento_Novo_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.F2 Then
            e.Handled = True

            If Button_Gravar.IsEnabled = True Then
                ' Moving focus first makes the code box lose focus, so its LostFocus lookup runs
                ' before Gravar saves.
                Button_Gravar.Focus()

                Button_Gravar.Gravar(False)
            End If

        ElseIf e.Key = Key.F5 Then
            e.Handled = True

            If Button_Novo.IsEnabled = True Then
                Button_Novo_Click()

            End If
        ElseIf e.Key = Key.Escape Then
            e.Handled = True

            If Button_Voltar.IsEnabled = True Then
                Button_Voltar_Click()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Loaded can fire again each time the control is shown. Focus is set every time, but the
    ''' Static flag, which is kept per instance, limits binding and DChecker setup to the first
    ''' load.
    ''' </summary>
    Private Sub UC_ProdServ_Fracionamento_Novo_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        TextBox_Codigo_Produto.Focus()

        Static Inicializado As Boolean = False
        If Inicializado Then
            Exit Sub
        End If
        Inicializado = True

        ' The quantity and name boxes edit the fractioning row of the parent's product controller.
        DataContext = Tela_Pai.Controlador_Produtos

        ' DChecker must have its Container before Start, because the container is what it watches.
        DChecker.Container = Tela_em_Si
        DChecker.Start()
    End Sub

    ''' <summary>
    ''' A Campo_Obrigatorio_Branco or any other exception sets e.Ocorreu_Erro so Button_Gravar knows
    ''' the save failed.
    ''' </summary>
    Private Sub Button_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles Button_Gravar.Valida_Gravacao
        Dim Foco As Control = Button_Gravar

        Try
            ' True when Linha has no Ordem yet, meaning a new fractioning is being saved rather
            ' than an existing one edited.
            Dim Achou_Ordem As Boolean = Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Linha.Ordem = 0

            Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Gravar_Linha()

            If Achou_Ordem = True Then
                ' The lookup by Linha.Ordem relies on Gravar_Linha having given the new row its
                ' Ordem. The saved row is read back from Contexto_Lista and appended to Lista.
                Dim Novo_Fracionamento As View_Prod_Serv_Fracionamento = (From Fracionamento In Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Contexto_Lista.Set(Of View_Prod_Serv_Fracionamento)
                                                                          Where Fracionamento.Ordem = Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Linha.Ordem
                                                                          Select Fracionamento).FirstOrDefault

                Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Lista.Add(Novo_Fracionamento)

            Else
                ' For an edit, Linha's values are copied onto the matching Lista item so the list
                ' shows the change without reloading. If no item matches, nothing is copied.
                Dim Fracionamento_Existente As View_Prod_Serv_Fracionamento = (From Fracionamento As View_Prod_Serv_Fracionamento In Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Lista
                                                                              Where Fracionamento.Ordem = Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Linha.Ordem).FirstOrDefault

                If Fracionamento_Existente IsNot Nothing Then
                    Objetos.Transfere_Dados(Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Linha, Fracionamento_Existente, Nothing, Nothing, False)
                End If

            End If

            ' Restarting after the save makes the saved state the clean state, which disables
            ' Button_Gravar again.
            DChecker.Start()

            Dim Codigo As String = Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Linha.Codigo_Prod_Serv_Fracionado
            Dim Nome As String = Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Linha.Nome_Prod_Serv_Fracionado

            ' The log records Cadastro for a new row and Alteracao_Cadastro for an edit, with the
            ' fractioned product's code and name.
            If Achou_Ordem Then
                Tela_Pai.Grava_Log("Gravou um fracionamento. " & Codigo & " - " & Nome, Funcoes_Util_Dados.Tipo_Log.Cadastro)
            Else
                Tela_Pai.Grava_Log("Alterou um fracionamento. " & Codigo & " - " & Nome, Funcoes_Util_Dados.Tipo_Log.Alteracao_Cadastro)
            End If

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Nome_Campo picks which box shows the message and gets focus. For any other field
            ' name, focus stays on Button_Gravar.
            e.Ocorreu_Erro = True

            If ex.Nome_Campo = "Quantidade" Then
                Foco = TextBox_Qtde_Produto
                TextBox_Qtde_Produto.Mensagem_Erro = ex.Message
            ElseIf ex.Nome_Campo = "Produto Fracionado" Then
                Foco = TextBox_Codigo_Produto
                TextBox_Codigo_Produto.Mensagem_Erro = ex.Message
            End If

            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Foco, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Exception
            ' Any other failure is shown over the parent's screen with no focus target.
            e.Ocorreu_Erro = True

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

End Class
