' Code-behind for a panel that lists the promotional prices of the product open in a parent
' screen, and lets the user add, edit, remove selected, or remove expired promotions. Adding and
' editing both go through Chama_Adicionar_Editar_Promocional, which positions the parent's
' promotional controller on a new or existing row and animates a PromotionalPriceControl into
' view; Retira_Novo_Promocional animates it out. Both removals ask for confirmation first and do
' their work in the dialog's completion handler, followed by logging. Tela_Pai must be assigned
' before any button is used, because every handler reads the parent's root screen, controller or
' DChecker.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Funcoes


Partial Public Class ProductPromotionsView
    ''' <summary>
    ''' Holds the editor currently on screen so Retira_Novo_Promocional hides that same instance; it
    ''' is replaced on every add or edit.
    ''' </summary>
    Private _Novo_Promocional As PromotionalPriceControl
    Private _Tela_Pai As Tela_ProdServ

    ''' <summary>
    ''' Parent screen that supplies the controllers, dialog hosts and DChecker; while it is Nothing,
    ''' every handler below fails on its first use.
    ''' </summary>
    Public Property Tela_Pai As Tela_ProdServ
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_ProdServ)
            _Tela_Pai = value
        End Set
    End Property
    Private Sub B_Adicionar_Promocional_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Promocional.Click
        Chama_Adicionar_Editar_Promocional()
    End Sub
    Private Sub B_Apagar_Promocional_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Promocional.Click

        ' An empty selection only shows a warning; DChecker is not touched and nothing is removed.
        If Lista_Promocional.SelectedItems.Count = 0 Then

            Dim _Dialogo = New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos uma promoção para remover.", Nothing, Nothing, False, , Tamanhos_Dialogo_Modal.Pequeno_Horizontal, Lista_Promocional, B_Apagar_Promocional)

            Exit Sub

        End If

        ' Runs before the confirmation is shown, so it happens even if the user then answers
        ' "Não".
        Tela_Pai.DChecker.Forcar_Carregar(True)

        Dim Lista_Para_Remover_Promocional = New List(Of View_Prod_Serv_Promocional)
        ' Copies the selected rows into a new list, which is handed to the dialog and comes back
        ' in Parametros_Adicionais inside the handler.
        Lista_Para_Remover_Promocional.AddRange((From A As View_Prod_Serv_Promocional In Lista_Promocional.SelectedItems Select A))

        Dim Dialogo As New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover do banco de dados a(s) promoção(ões) selecionada(s)?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Pequeno_Horizontal, Lista_Para_Remover_Promocional, B_Apagar_Promocional, False)

        AddHandler Dialogo.Dialogo_Concluido, Sub(Dialogo_Mensagem As Dialogo, Parametros As Dialogo_Concluido_EventArgs)

                          ' Only "Não" cancels, and it is also the dialog's default button.
                          If Dialogo_Mensagem.Botao_Selecionado = "Não" Then Exit Sub

                          Dim _Promocoes As List(Of View_Prod_Serv_Promocional) = CType(Parametros.Parametros_Adicionais, List(Of View_Prod_Serv_Promocional))

                          Try

                              ' Removal in the controller happens first and Gravar_Lista then
                              ' persists the list; an exception from either is shown as a message,
                              ' and both log entries are skipped.
                              _Tela_Pai.Controlador_Produtos.Controlador_Promocional.Remover_Precos_Promocionais(_Promocoes)

                              _Tela_Pai.Controlador_Produtos.Controlador_Promocional.Gravar_Lista()

                              ' With 2 promotions on a product coded 10 named X, this yields
                              ' "Apagou 2 preço(s) promocional(is) do produto Código:10 Nome:X".
                              Dim Log_Acao As String = "Apagou " & _Promocoes.Count & " preço(s) promocional(is) do produto Código:" & _Tela_Pai.Controlador_Produtos.Linha.Codigo & " Nome:" & _Tela_Pai.Controlador_Produtos.Linha.Nome

                              S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.TELA, S9_Classe_Dados.Util.Log.[Enum].Telas.PROD_SERV, S9_Classe_Dados.Util.Log.[Enum].Acao_BASICO.APAGAR, Log_Acao)

                              If S9_Ambiente.Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado = True Then
                                  Dim Log_Promocoes As String = "Removeu " & _Promocoes.Count & " promoções. Filiais/Tabelas de Preço: ["

                                  ' Reads the captured outer list, which holds the same rows as
                                  ' _Promocoes.
                                  Dim Lista_Para_Remover_Log = (From i In Lista_Para_Remover_Promocional Select i.Nome_Filial, i.Nome_Tabela).ToList

                                  Lista_Para_Remover_Log.ForEach(Sub(F)

                                                                     Log_Promocoes &= F.Nome_Filial & " - " & F.Nome_Tabela & ","

                                                                 End Sub)

                                  ' Drops the trailing comma, giving for example "[A - T1,B -
                                  ' T2]"; the list has at least one item because an empty
                                  ' selection exits earlier.
                                  Log_Promocoes = Log_Promocoes.Remove(Log_Promocoes.Length - 1) & "]"

                                  Tela_Pai.Grava_Log(Log_Promocoes, S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Mais_Detalhes)

                              End If

                          Catch ex As Exception

                              S9_Funcoes.Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, , , , , Tamanhos_Dialogo_Modal.Pequeno_Horizontal)

                          End Try

                      End Sub

    End Sub
    Private Sub B_Editar_Promocional_Click() Handles B_Editar_Promocional.Click

        ' Editing needs exactly one selected row: none and more than one each show their own
        ' warning.
        If Lista_Promocional.SelectedItem Is Nothing Then

            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Editar", "Selecione uma promoção para editar.", , , , , Tamanhos_Dialogo_Modal.Pequeno_Horizontal, , B_Editar_Promocional)

            Exit Sub

        End If

        If Lista_Promocional.SelectedItems.Count > 1 Then

            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Editar", "Selecione apenas uma promoção para editar.", , , , , Tamanhos_Dialogo_Modal.Pequeno_Horizontal, , B_Editar_Promocional)

            Exit Sub

        End If

        ' The row is found again by its Ordem; an Ordem of 0 would be handled as a new promotion
        ' by the called method.
        Chama_Adicionar_Editar_Promocional(CType(Lista_Promocional.SelectedValue, View_Prod_Serv_Promocional).Ordem)

    End Sub
    Private Sub Lista_Promocional_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Lista_Promocional.MouseDoubleClick

        ' Only a double-click that Verifica_Se_Clicou_ListBoxItem accepts as landing on a list
        ' item leads to editing.
        If Funcoes.Verifica_Se_Clicou_ListBoxItem(e) = True Then

            B_Editar_Promocional_Click()

        End If

    End Sub
    Private Sub B_Apagar_Expiradas_Promocional_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Expiradas_Promocional.Click

        ' No extra parameters are passed; the controller itself decides which promotions count as
        ' expired.
        Dim _Dialogo As New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover as promoções vencidas?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Pequeno_Horizontal, , , False)
        AddHandler _Dialogo.Dialogo_Concluido, Sub(Dialogo_Mensagem As Dialogo, Parametros As Dialogo_Concluido_EventArgs)

                                                   If Dialogo_Mensagem.Botao_Selecionado = "Não" Then

                                                       Exit Sub

                                                   End If

                                                   ' Here DChecker is flagged only after the user
                                                   ' confirms, unlike the selected-row removal.
                                                   Tela_Pai.DChecker.Forcar_Carregar(True)

                                                   Tela_Pai.Controlador_Produtos.Controlador_Promocional.Remover_Precos_Promocionais_Expirados()

                                                   If S9_Ambiente.Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado = True Then

                                                       Tela_Pai.Grava_Log("Removeu promoções expiradas", S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Mais_Detalhes)

                                                   End If

                                               End Sub

    End Sub
    ''' <summary>
    ''' Ordem 0 means add, so Nova_Linha starts a new row; any other value makes Acha1 position the
    ''' controller on the row with that Ordem. The editor is built afterwards, so it receives the
    ''' controller already on the target row.
    ''' </summary>
    Public Sub Chama_Adicionar_Editar_Promocional(Optional Ordem_Promocional As Integer = 0)

        If Ordem_Promocional = 0 Then

            _Tela_Pai.Controlador_Produtos.Controlador_Promocional.Nova_Linha()

        Else

            _Tela_Pai.Controlador_Produtos.Controlador_Promocional.Acha1(Function(A) A.Ordem = Ordem_Promocional)

        End If

        Tela_Pai.DChecker.Forcar_Carregar(True)

        _Novo_Promocional = New PromotionalPriceControl(Me, _Tela_Pai.Controlador_Produtos)

        ' Once the editor is shown, focus goes to Busca_Filial when Habilita_Corporate is on and
        ' to B_Voltar otherwise.
        Modulo_Animacoes.Exibir_Tela(_Novo_Promocional, _Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si,, 300, , True, Sub()

                                                                                                                   If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate = True Then

                                                                                                                       _Novo_Promocional.Busca_Filial.Focus()

                                                                                                                   Else

                                                                                                                       _Novo_Promocional.B_Voltar.Focus()

                                                                                                                   End If

                                                                                                               End Sub)

    End Sub
    ''' <summary>
    ''' The editor receives this view in its constructor; after hiding, focus returns to the add
    ''' button.
    ''' </summary>
    Public Sub Retira_Novo_Promocional()

        Modulo_Animacoes.Ocultar_Tela(_Novo_Promocional, 300, , True, Sub() B_Adicionar_Promocional.Focus())

    End Sub
    Dim Tela_Ajuda_Preco_Promocional As Ajuda_ProdServ_Promocional
    Private Sub B_Ajuda_Preco_Promocional_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Preco_Promocional.MouseUp

        ' A new help popup is created only when none exists or the previous one is FECHADO, so
        ' repeated clicks never open a second one.
        If Tela_Ajuda_Preco_Promocional Is Nothing OrElse Tela_Ajuda_Preco_Promocional.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.FECHADO Then

            Tela_Ajuda_Preco_Promocional = New Ajuda_ProdServ_Promocional

            Tela_Ajuda_Preco_Promocional.Mostrar(Me, B_Ajuda_Preco_Promocional)

        End If

    End Sub
End Class
