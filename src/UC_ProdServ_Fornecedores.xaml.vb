' Manages a product's supplier list. A supplier-only search adds the suppliers picked in it, a
' confirmation dialog removes the selected ones, and a supplier registration screen adds the
' record saved there. Every add or remove goes through
' Tela_Pai.Controlador_Produtos.Controlador_Fornecedor and is followed by
' DChecker.Verifica_Controle_Alterado and a Grava_Log entry. The add and remove buttons both check
' PODE_ALTERAR_FORNECEDORES first and call DChecker.Forcar_Carregar(True) before starting.
' Tela_Pai must be set before any handler runs, because every path reads its members.
Imports System.Object
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Classes
Imports S9_Excecao.Excecoes
Imports S9_Utilitarios_Dados
Imports S9_Ambiente
Imports System.Windows.Input

Partial Public Class ProdServFornecedoresScreen
    ''' <summary>
    ''' Backdrop shown behind the supplier registration screen; it is hidden again after that screen
    ''' closes or after a save.
    ''' </summary>
    Private _Espera_Circular As New S9_Funcoes.Espera_Circular


    ''' <summary>
    ''' Created on first use in Anima_Cad_Fornecedor and then reused, so its Fechou_Tela and
    ''' Gravou_Cli_For handlers stay attached to the same instance.
    ''' </summary>
    WithEvents _Cad_Fornecedor As Tela_Cli_For

    Property Tela_Pai As Tela_ProdServ

    'Fornecedor
    WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' Builds a new search on every call and assigns it to the WithEvents field, so
    ''' Terminou_Pesquisa_Selecao_Multipla is handled on the new instance.
    ''' </summary>
    Sub Localiza_Fornecedor()

        'Busca
        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "", "", "Nome", New CustomerSupplierSearchFilterView(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, , New Classe_Cli_For(False, True), Nothing, Nothing, "", Nothing)

        ' Photos are searched only while the full template "Busca_Completa_CliFor" is active, and
        ' this is re-evaluated each time the user switches template.
        AddHandler _Pesquisa_Fornecedor.Alterou_Template,
                Sub(send, Nome_Template)
                    _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
                End Sub

        ' Applies the same rule to the starting layout, since Alterou_Template is raised only when
        ' the template changes.
        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = _Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor"

        ' The filter flags below restrict results to the supplier type; every other party type is
        ' switched off.
        _Pesquisa_Fornecedor.Controlador.Controlador_Filtro.Tipo_Cliente = False
        _Pesquisa_Fornecedor.Controlador.Controlador_Filtro.Tipo_Comissionado = False
        _Pesquisa_Fornecedor.Controlador.Controlador_Filtro.Tipo_Fornecedor = True
        _Pesquisa_Fornecedor.Controlador.Controlador_Filtro.Tipo_Outros = False
        _Pesquisa_Fornecedor.Controlador.Controlador_Filtro.Tipo_Revendedor = False
        _Pesquisa_Fornecedor.Controlador.Controlador_Filtro.Tipo_Funcionario = False


        ' Opens in selection mode anchored to the add button, which also gets focus back
        ' afterwards.
        _Pesquisa_Fornecedor.Abrir_Selecao(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, Button_Adiciona_Fornecedor, "", New Thickness(30, 25, 30, 25), Button_Adiciona_Fornecedor, True, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Adds each chosen supplier until the list shows five items, then shows one dialog listing
    ''' every failure plus an overflow warning.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa_Selecao_Multipla(Cancelado As Boolean, Entidades_Selecionadas As System.Collections.Generic.List(Of Cli_For_Movimento)) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa_Selecao_Multipla

        If Cancelado Then
            Exit Sub
        End If


        'Fornecedores

        Dim Qtd = Lista_Fornecedor.Items.Count + Entidades_Selecionadas.Count

        ' Messages accumulate here so the user sees a single dialog instead of one per failed
        ' supplier.
        Dim Erros As String = ""


        'Adiciona o Fornecedor
        For Each Item_Fornecedor In Entidades_Selecionadas

            ' The cap is checked against the displayed list items before each add, so existing
            ' entries count toward the five.
            If Lista_Fornecedor.Items.Count = 5 Then
                Exit For
            End If

            ' Passes False so Adiciona_Fornecedor returns its message without showing its own
            ' dialog.
            Dim Erro_Adicao As String = Adiciona_Fornecedor(Item_Fornecedor.Ordem, Item_Fornecedor.Codigo, Item_Fornecedor.Nome, Item_Fornecedor.Fone_1, Item_Fornecedor.Fone_2, False)

            If Erro_Adicao <> "" Then
                ' Qtd starts as existing plus selected and drops by one per failure. Example: 3
                ' listed, 4 selected, 1 duplicate gives Qtd 7 - 1 = 6, which exceeds five, so the
                ' overflow warning is appended.
                Qtd = Qtd - 1
                Erros &= Erro_Adicao & vbCrLf & vbCrLf
            End If


        Next

        If Qtd > 5 Then
            Erros &= "Foi selecionado um quantidade superior a máxima de fornecedores os demais foram ignorados."
        End If

        ' An empty Erros means every selected supplier was added without exceeding the cap.
        If Erros <> "" Then
            S9_Funcoes.Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", Erros, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Button_Adiciona_Fornecedor, Nothing, "", TextAlignment.Center, False, True, False)

        End If

    End Sub

    ''' <summary>
    ''' Returns an empty string on success or the error text on failure, and shows that text in a
    ''' dialog only when Exibir_Alerta_Erro is True.
    ''' </summary>
    Function Adiciona_Fornecedor(Ordem_Fornecedor As Integer, Codigo_Fornecedor As Long, Nome_Fornecedor As String, Fone1 As String, Fone2 As String, Exibir_Alerta_Erro As Boolean) As String

        Button_Adiciona_Fornecedor.Focus()

        Dim Mensagem As String = ""

        Try

            ' The controller reports validation problems as exceptions, which the Catch blocks
            ' below turn into the returned message.
            _Tela_Pai.Controlador_Produtos.Controlador_Fornecedor.Adiciona_Fornecedor(Ordem_Fornecedor, Codigo_Fornecedor, Nome_Fornecedor, Fone1, Fone2)

            ' Reached only when the add succeeded, so failed adds neither mark the screen as
            ' changed nor write a log.
            _Tela_Pai.DChecker.Verifica_Controle_Alterado()

            Me.Tela_Pai.Grava_Log("Adicionou Fornecedor. " & Codigo_Fornecedor & " - " & Nome_Fornecedor, Funcoes_Util_Dados.Tipo_Log.Fornecedor_Insert)


        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

            Mensagem = ex.Message

        Catch ex As S9_Excecao.Excecoes.Validacao.Valor_Ja_Esta_na_Lista

            Mensagem = ex.Message

        Catch ex As S9_Excecao.Excecoes.Validacao.Quantidade_Maxima_Itens_Lista

            ' Replaces the exception text with a fixed message about the maximum supplier count.
            Mensagem = "A quantidade máxima de fornecedores já foi informada."

        Catch ex As Exception

            ' Catches any other exception too, so a failed add never propagates to the caller; it
            ' only yields a message.
            Mensagem = ex.Message
        End Try


        If Mensagem <> "" AndAlso Exibir_Alerta_Erro Then
            S9_Funcoes.Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Button_Adiciona_Fornecedor, Nothing, "", TextAlignment.Center, False, True, False)
        End If


        Return Mensagem


    End Function

    ''' <summary>
    ''' Requires at least one selected row, then asks for confirmation before removing anything.
    ''' </summary>
    Sub Remove_Fornecedor()

        If Lista_Fornecedor.SelectedItems.Count = 0 Then
            S9_Funcoes.Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos um fornecedor para remover.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Button_Remove_Fornecedor, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' "Não" is the default button, so a confirmation dismissed without choosing Sim removes
        ' nothing.
        Dim Dialogo As New S9_Funcoes.Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover o(s) fornecedor(es) selecionado(s) ?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Button_Remove_Fornecedor, False, "", True, False)

        AddHandler Dialogo.Dialogo_Concluido,
        Sub(ByVal Dialogo_Mensagem As S9_Funcoes.Dialogo, ByVal Parametros As S9_Funcoes.Dialogo_Concluido_EventArgs)

            If Dialogo_Mensagem.Botao_Selecionado = "Não" Then
                Exit Sub
            End If

            ' Copies the selection into a new list first, so removing suppliers does not alter the
            ' collection being enumerated.
            Dim Fornecedores_Selecionados = (From c As Fornec_Prod_Tela In Lista_Fornecedor.SelectedItems).ToList

            For Each Item_Fornecedor In Fornecedores_Selecionados

                ' Code and name are captured before removal because both log messages below use
                ' them.
                Dim Codigo As Long = Item_Fornecedor.Codigo_Fornecedor
                Dim Nome As String = Item_Fornecedor.Nome_Fornecedor

                _Tela_Pai.Controlador_Produtos.Controlador_Fornecedor.Remove_Fornecedor(Item_Fornecedor)

                _Tela_Pai.DChecker.Verifica_Controle_Alterado()

                ' Once the list is empty, focus returns to the add button instead of the remove
                ' button.
                If _Tela_Pai.Controlador_Produtos.Controlador_Fornecedor.Lista_Fornecedores.Count = 0 Then

                    Dialogo.Retorno_Foco = Button_Adiciona_Fornecedor

                End If


                ' Each removed supplier is logged twice: here with product code and name, and
                ' below through Grava_Log.
                Dim Mensagem As String = "Apagou o fornecedor " & Codigo & " - " & Nome & " do produto código:" & _Tela_Pai.Controlador_Produtos.Linha.Codigo & " Nome:" & _Tela_Pai.Controlador_Produtos.Linha.Nome

                S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Ativo_Tecnico, S9_Classe_Dados.Util.Log.Enum.Telas.Produto_Servico, S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.Remover, Mensagem)

                Me.Tela_Pai.Grava_Log("Removeu Fornecedor. " & Codigo & " - " & Nome, Funcoes_Util_Dados.Tipo_Log.Fornecedor_Delete)


            Next

        End Sub

    End Sub

    Private Sub Button_Adiciona_Fornecedor_Click(sender As Object, e As RoutedEventArgs) Handles Button_Adiciona_Fornecedor.Click

        ' A user without permission sees their nickname in the warning, and no search opens.
        If Not _Tela_Pai.Controlador_Produtos.Controlador_Permissoes.PODE_ALTERAR_FORNECEDORES Then
            S9_Funcoes.Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar fornecedores.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Button_Adiciona_Fornecedor, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' Blocks opening the search when five suppliers are already listed, matching the cap used
        ' when adding.
        If Lista_Fornecedor.Items.Count = 5 Then
            S9_Funcoes.Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", "A quantidade máxima de fornecedores já foi informada.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Button_Adiciona_Fornecedor, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' Called before the search opens so the change tracker is primed ahead of the edit.
        Tela_Pai.DChecker.Forcar_Carregar(True)

        Localiza_Fornecedor()

    End Sub
    Private Sub Button_Remove_Fornecedor_Click(sender As Object, e As RoutedEventArgs) Handles Button_Remove_Fornecedor.Click

        ' Same permission rule as adding; on failure, focus returns to the remove button.
        If Not _Tela_Pai.Controlador_Produtos.Controlador_Permissoes.PODE_ALTERAR_FORNECEDORES Then
            S9_Funcoes.Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar fornecedores.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Button_Remove_Fornecedor, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If


        Tela_Pai.DChecker.Forcar_Carregar(True)

        Remove_Fornecedor()

    End Sub


    Private _Ajuda_ProdServ_Fornecedores As Ajuda_Fornecedores_ProdServ
    Private Sub B_Ajuda_Fornecedores_ProdServ_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Fornecedores_ProdServ.MouseUp

        ' A new help popup is created only when none exists or the current one is closing, so
        ' repeated clicks do not stack popups.
        If _Ajuda_ProdServ_Fornecedores Is Nothing OrElse _Ajuda_ProdServ_Fornecedores.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechando Then
            _Ajuda_ProdServ_Fornecedores = New Ajuda_Fornecedores_ProdServ()

            _Ajuda_ProdServ_Fornecedores.Mostrar(Me, B_Ajuda_Fornecedores_ProdServ, Nothing)
        End If

    End Sub

    Private Sub B_Fornecedor_Click(sender As Object, e As RoutedEventArgs) Handles B_Fornecedor.Click

        ' Shows the circular wait backdrop, then opens the registration screen through the
        ' Anima_Cad_Fornecedor callback.
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Tela_Pai.Tela_Raiz, Nothing, False, 50, 0, True, AddressOf Anima_Cad_Fornecedor, Nothing, True, Nothing)

    End Sub

    Private Sub Anima_Cad_Fornecedor()

        If _Cad_Fornecedor Is Nothing Then
            _Cad_Fornecedor = New Tela_Cli_For
        End If

        ' Opens the registration screen directly, without its search screen, over the parent's
        ' root screen and menu.
        _Cad_Fornecedor.Exibir_Sem_Tela_Busca(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Visibility.Visible, "", False, Ambiente.Estilo_Borda_Fundo_Modulos.Nenhum, Nothing, Tela_Pai.Menu_Pai)

    End Sub

    ''' <summary>
    ''' Runs after the registration screen has been hidden: removes the backdrop and puts focus back
    ''' on the supplier button.
    ''' </summary>
    Private Sub Anima_Acesso_Cad_Fornecedor()

        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 300, 0, True, Nothing, False, Nothing)
        B_Fornecedor.Focus()

    End Sub

    ''' <summary>
    ''' Closing without saving hides the screen, then hands off to Anima_Acesso_Cad_Fornecedor.
    ''' </summary>
    Private Sub _Cad_Fornecedor_Fechou_Tela() Handles _Cad_Fornecedor.Fechou_Tela

        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Cad_Fornecedor, 300, 0, True, AddressOf Anima_Acesso_Cad_Fornecedor, False, Nothing)

    End Sub

    ''' <summary>
    ''' Hides the registration screen, then the backdrop, and only then adds the saved record with
    ''' alerts on. No permission or count check is made here, so a full list is reported through the
    ''' controller's maximum-items message.
    ''' </summary>
    Private Sub _Cad_Fornecedor_Gravou_Cli_For(Cli_For As Cli_For) Handles _Cad_Fornecedor.Gravou_Cli_For
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Cad_Fornecedor, 300, 0, True,
        Sub()
            S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 300, 0, True,
            Sub()
                Adiciona_Fornecedor(Cli_For.Ordem, Cli_For.Codigo, Cli_For.Nome, Cli_For.Fone_1, Cli_For.Fone_2, True)
            End Sub, False, Nothing)
        End Sub, False, Nothing)
    End Sub

End Class
