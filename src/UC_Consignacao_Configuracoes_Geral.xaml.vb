' Lets a consignment settings screen choose the operations it uses. Four lookup fields
' (purchase/sale, consignment, return and a non-stock exit) each open a search window filtered by
' operation type, and the chosen operation is written back into a matching detail object on the
' data context. The Entrada_Saida setting decides which type codes each filter accepts: 1 means
' exit and any other value means entry. Each lookup click creates a new search window in a
' WithEvents field, and that window's Selecionou_Entidade event then fills or clears the field's
' Valor_Salvar, Valor_Chave and Valor_Detalhe. The parent screen is looked up once in the visual
' tree and supplies the owner windows for searches and dialogs.
Imports System.Data.Entity
Imports System.Data.SqlClient
Imports System.Linq.Expressions
Imports S9_Classe_Dados.S9DbContext
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class UC_Consignacao_Configuracoes_Geral

#Region "Objetos"

    ''' <summary>
    ''' Each field holds the search window opened by the last lookup click so its
    ''' Selecionou_Entidade event reaches the Handles method below. Assigning a new window to a
    ''' WithEvents field unhooks the previous one, so only the latest window's selection is handled.
    ''' </summary>
    Private WithEvents _Tela_Busca_Basica_Operacao_Consignacao As Tela_Busca_Basicos(Of Operacoes, Operacoes)
    Private WithEvents _Tela_Busca_Basica_Operacao_Venda As Tela_Busca_Basicos(Of Operacoes, Operacoes)
    Private WithEvents _Tela_Busca_Basica_Operacao_Devolucao As Tela_Busca_Basicos(Of Operacoes, Operacoes)
    Private WithEvents _Tela_Busca_Basica_Operacao_Saida As Tela_Busca_Basicos(Of Operacoes, Operacoes)

    ''' <summary>
    ''' Shadows hides an inherited member with the same name; this field only caches the ancestor
    ''' screen found by Tela_Pai.
    ''' </summary>
    Private Shadows _Tela_Pai As ConsignmentSettingsScreen

#End Region

#Region "Auxiliares Visual"


    ''' <summary>
    ''' Retorna a Tela Pai da Tela de Configuração
    ''' </summary>
    Public ReadOnly Property Tela_Pai() As ConsignmentSettingsScreen
        Get
            ' The visual tree is searched only while the cache is empty. If no
            ' ConsignmentSettingsScreen ancestor is found, the field stays Nothing and the search
            ' runs again on the next access.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of ConsignmentSettingsScreen)(Me, Nothing)

            End If

            Return _Tela_Pai
        End Get
    End Property


    ''' <summary>
    ''' Retorna a Configuração
    ''' </summary>
    Public ReadOnly Property Controlador_Configuracoes() As Classe_Consignacao_Configuracoes
        Get
            ' Every handler reads and writes the configuration through this property. It therefore
            ' relies on the control's DataContext being a Classe_Consignacao_Configuracoes.
            Return DataContext
        End Get
    End Property


    ''' <summary>
    ''' Opens the purchase/sale search. In exit mode it accepts two type codes (consignment exit and
    ''' sale exit); in entry mode it accepts only the purchase entry code, so a code array is used
    ''' instead of a single value.
    ''' </summary>
    Private Sub Operacao_Compra_Venda_Busca_Clicou_Lupa(ByVal sender As Object, _
                                                        ByVal e As Clicou_LupaEventArgs) Handles Operacao_Compra_Venda_Busca.Clicou_Lupa

        Dim Codes As String()
        Dim _Entrada_Saida As String = ""

        ' Any value other than 1 takes the entry branch, not only 2.
        If Controlador_Configuracoes.Entrada_Saida = 1 Then '1 é saída

            Codes = {Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Saida_Consignacao),
                   Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Saida_Venda)}

            _Entrada_Saida = "Saída"

        Else '2 é entrada

            Codes = {Ex_Enumeradores.Ler_Codigo(Operacao_Entrada.Entrada_Compra)}

            _Entrada_Saida = "Entrada"

        End If

        ' The filter keeps only operations with Ordem > 0 whose Tipo is in Codes. For example,
        ' with Entrada_Saida = 1, an operation with Ordem 3 and the sale-exit type passes, while
        ' one with Ordem 0 is dropped. Because Ordem becomes Valor_Salvar, a real selection never
        ' equals the 0 used to mean "none".
        _Tela_Busca_Basica_Operacao_Venda = New Tela_Busca_Basicos(Of Operacoes, Operacoes)(Tela_Pai.Tela_Raiz,
                                                                      Tela_Pai.Tela_Em_Si,
                                                                      "Operações de " & _Entrada_Saida & " - Busca",
                                                                      Operacao_Devolucao_Busca,
                                                                      Nothing,
                                                                      Operacao_Compra_Venda_Busca.Text,
                                                                      Nothing,
                                                                      Function(C) C.Ordem > 0 _
                                                                                    AndAlso Codes.Contains(C.Tipo),
                                                                      {"Nome",
                                                                       "Codigo",
                                                                       "Movimenta_Estoque",
                                                                       "Ordem"})


    End Sub


    Private Sub Tela_Busca_Basica_Operacao_Venda_Selecionou_Entidade(
       ByVal Entidades_Selecionada As List(Of Operacoes)) Handles _Tela_Busca_Basica_Operacao_Venda.Selecionou_Entidade

        ' An empty selection clears the field: 0, 0 and "" mark that no operation is chosen. Focus
        ' goes back to the lookup so the user can try again.
        If Entidades_Selecionada.Count = 0 Then

            With Controlador_Configuracoes.Detalhe_Operacao_Compra_Venda

                ' The three values are written with Desabilita_Buscas set to True. It is always
                ' set to False afterwards, not restored to its earlier value.
                .Desabilita_Buscas = True

                .Valor_Salvar = 0
                .Valor_Chave = 0
                .Valor_Detalhe = ""

                .Desabilita_Buscas = False

            End With

            Operacao_Compra_Venda_Busca.Focus()

            Exit Sub

        End If


        ' Only the first selected operation is used. The Count check above ensures the list is not
        ' empty here.
        Dim _Entidade As Operacoes = Entidades_Selecionada.FirstOrDefault

        With Controlador_Configuracoes.Detalhe_Operacao_Compra_Venda

            .Desabilita_Buscas = True

            ' Ordem is what gets stored, while Codigo and Nome fill the key and description shown
            ' in the lookup.
            .Valor_Salvar = _Entidade.Ordem
            .Valor_Chave = _Entidade.Codigo
            .Valor_Detalhe = _Entidade.Nome

            .Desabilita_Buscas = False

        End With


        ' The operation is kept even when it does not move stock; the dialog only warns the user.
        If Not _Entidade.Movimenta_Estoque Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                           "Atenção",
                           "Você selecionou uma operação que não movimenta estoque.",
                           focus_elemento_fechar:=Operacao_Devolucao_Busca)

        End If

    End Sub


    ''' <summary>
    ''' Same flow as the purchase/sale lookup, but each direction maps to a single
    ''' technical-transfer type code, so the filter compares Tipo with one value.
    ''' </summary>
    Private Sub Operacao_Consignacao_Busca_Clicou_Lupa(ByVal sender As Object,
                                                      ByVal e As Clicou_LupaEventArgs) Handles Operacao_Consignacao_Busca.Clicou_Lupa

        Dim _Entrada_Saida As String = ""
        Dim Code As String = ""

        If Controlador_Configuracoes.Entrada_Saida = 1 Then '1 é saída

            Code = Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Saida_Cessao_Tecnica)

            _Entrada_Saida = "Saída"


        Else '2 é entrada

            Code = Ex_Enumeradores.Ler_Codigo(Operacao_Entrada.Entrada_Cessao_Tecnica)

            _Entrada_Saida = "Entrada"

        End If


        _Tela_Busca_Basica_Operacao_Consignacao = New Tela_Busca_Basicos(Of Operacoes, Operacoes)(Tela_Pai.Tela_Raiz,
                                                                      Tela_Pai.Tela_Em_Si,
                                                                      "Operações de " & _Entrada_Saida & " - Busca",
                                                                      Operacao_Consignacao_Busca,
                                                                      Nothing,
                                                                      Operacao_Consignacao_Busca.Text,
                                                                      Nothing,
                                                                      Function(C) C.Ordem > 0 _
                                                                                    AndAlso C.Tipo = Code,
                                                                      {"Nome",
                                                                       "Codigo",
                                                                       "Movimenta_Estoque",
                                                                       "Ordem"})


    End Sub


    ''' <summary>
    ''' Fills or clears Detalhe_Operacao_Consignacao the same way the purchase/sale handler does,
    ''' and also warns when the chosen operation does not move stock.
    ''' </summary>
    Private Sub Tela_Busca_Basica_Operacao_Consignacao_Selecionou_Entidade(
     ByVal Entidades_Selecionada As List(Of Operacoes)) _
        Handles _Tela_Busca_Basica_Operacao_Consignacao.Selecionou_Entidade

        If Entidades_Selecionada.Count = 0 Then

            With Controlador_Configuracoes.Detalhe_Operacao_Consignacao

                .Desabilita_Buscas = True

                .Valor_Salvar = 0
                .Valor_Chave = 0
                .Valor_Detalhe = ""

                .Desabilita_Buscas = False

            End With

            Operacao_Consignacao_Busca.Focus()

            Exit Sub

        End If


        Dim _Entidade As Operacoes = Entidades_Selecionada.FirstOrDefault

        With Controlador_Configuracoes.Detalhe_Operacao_Consignacao

            .Desabilita_Buscas = True

            .Valor_Salvar = _Entidade.Ordem
            .Valor_Chave = _Entidade.Codigo
            .Valor_Detalhe = _Entidade.Nome

            .Desabilita_Buscas = False

        End With

        If Not _Entidade.Movimenta_Estoque Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                           "Atenção",
                           "Você selecionou uma operação que não movimenta estoque.",
                           focus_elemento_fechar:=Operacao_Consignacao_Busca)

        End If

    End Sub


    ''' <summary>
    ''' The return lookup uses the opposite direction to the setting. When Entrada_Saida is 1
    ''' (exit), it searches consignment-return entries; otherwise it searches consignment-return
    ''' exits, and the window title shows that opposite direction.
    ''' </summary>
    Private Sub Operacao_Devolucao_Busca_Clicou_Lupa(ByVal sender As Object,
                                                            ByVal e As Clicou_LupaEventArgs) Handles Operacao_Devolucao_Busca.Clicou_Lupa

        Dim _Entrada_Saida As String = ""
        Dim Code As String = ""

        If Controlador_Configuracoes.Entrada_Saida = 1 Then '1 é saída

            Code = Ex_Enumeradores.Ler_Codigo(Operacao_Entrada.Entrada_Devolucao_Consignacao)

            _Entrada_Saida = "Entrada"


        Else '2 é entrada

            Code = Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Saida_Devolucao_Consignacao)

            _Entrada_Saida = "Saída"

        End If

        _Tela_Busca_Basica_Operacao_Devolucao = New Tela_Busca_Basicos(Of Operacoes, Operacoes)(Tela_Pai.Tela_Raiz,
                                                                      Tela_Pai.Tela_Em_Si,
                                                                      "Operações de " & _Entrada_Saida & " - Busca",
                                                                      Operacao_Consignacao_Busca,
                                                                      Nothing,
                                                                      Operacao_Devolucao_Busca.Text,
                                                                      Nothing,
                                                                      Function(C) C.Ordem > 0 _
                                                                                    AndAlso C.Tipo = Code,
                                                                      {"Nome",
                                                                       "Codigo",
                                                                       "Movimenta_Estoque",
                                                                       "Ordem"})

    End Sub


    ''' <summary>
    ''' Fills or clears Detalhe_Operacao_Devolucao with the chosen operation's Ordem, Codigo and
    ''' Nome, and warns when the operation does not move stock.
    ''' </summary>
    Private Sub Tela_Busca_Basica_Operacao_Devolucao_Selecionou_Entidade(
     ByVal Entidades_Selecionada As List(Of Operacoes)) _
        Handles _Tela_Busca_Basica_Operacao_Devolucao.Selecionou_Entidade

        If Entidades_Selecionada.Count = 0 Then

            With Controlador_Configuracoes.Detalhe_Operacao_Devolucao

                .Desabilita_Buscas = True

                .Valor_Salvar = 0
                .Valor_Chave = 0
                .Valor_Detalhe = ""

                .Desabilita_Buscas = False

            End With

            Operacao_Devolucao_Busca.Focus()

            Exit Sub

        End If


        Dim _Entidade As Operacoes = Entidades_Selecionada.FirstOrDefault

        With Controlador_Configuracoes.Detalhe_Operacao_Devolucao

            .Desabilita_Buscas = True

            .Valor_Salvar = _Entidade.Ordem
            .Valor_Chave = _Entidade.Codigo
            .Valor_Detalhe = _Entidade.Nome

            .Desabilita_Buscas = False

        End With

        If Not _Entidade.Movimenta_Estoque Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                           "Atenção",
                           "Você selecionou uma operação que não movimenta estoque.",
                           focus_elemento_fechar:=Operacao_Consignacao_Busca)

        End If

    End Sub


    ''' <summary>
    ''' This lookup ignores the Entrada_Saida setting and always searches exit operations.
    ''' </summary>
    Private Sub Operacao_Saida_Busca_Clicou_Lupa(ByVal sender As Object,
                                                       ByVal e As Clicou_LupaEventArgs) _
        Handles Operacao_Saida_Busca.Clicou_Lupa

        ' An operation passes only if Ordem > 0, Codigo < 1000, Entrada_Saida is "S", and it moves
        ' neither money nor stock. For example, Codigo 999 can pass, but Codigo 1000 cannot.
        ' Because stock movement is excluded, no stock warning is needed after selection.
        _Tela_Busca_Basica_Operacao_Saida = New Tela_Busca_Basicos(Of Operacoes, Operacoes)(Tela_Pai.Tela_Raiz,
                                                                      Tela_Pai.Tela_Em_Si,
                                                                      "Operações de Saída - Busca",
                                                                      Operacao_Consignacao_Busca,
                                                                      Nothing,
                                                                      Operacao_Saida_Busca.Text,
                                                                      Nothing,
                                                                      Function(C) C.Ordem > 0 _
                                                                                  AndAlso C.Codigo < 1000 _
                                                                                  AndAlso C.Entrada_Saida = "S" _
                                                                                  AndAlso C.Movimenta_Dinheiro = False _
                                                                                  AndAlso C.Movimenta_Estoque = False,
                                                                      {"Nome",
                                                                       "Codigo",
                                                                       "Movimenta_Estoque",
                                                                       "Ordem"})


    End Sub


    ''' <summary>
    ''' Fills or clears Detalhe_Operacao_Saida. Instead of showing a warning, it moves focus forward
    ''' after a selection.
    ''' </summary>
    Private Sub Tela_Busca_Basica_Operacao_Saida_Selecionou_Entidade(
     ByVal Entidades_Selecionada As List(Of Operacoes)) _
        Handles _Tela_Busca_Basica_Operacao_Saida.Selecionou_Entidade

        If Entidades_Selecionada.Count = 0 Then

            With Controlador_Configuracoes.Detalhe_Operacao_Saida

                .Desabilita_Buscas = True

                .Valor_Salvar = 0
                .Valor_Chave = 0
                .Valor_Detalhe = ""

                .Desabilita_Buscas = False

            End With

            Operacao_Saida_Busca.Focus()

            Exit Sub

        End If


        Dim _Entidade As Operacoes = Entidades_Selecionada.FirstOrDefault

        With Controlador_Configuracoes.Detalhe_Operacao_Saida

            .Desabilita_Buscas = True

            .Valor_Salvar = _Entidade.Ordem
            .Valor_Chave = _Entidade.Codigo
            .Valor_Detalhe = _Entidade.Nome

            .Desabilita_Buscas = False

        End With

        ' Moves keyboard focus to the next element in tab order, so the user continues past the
        ' exit lookup.
        Operacao_Saida_Busca.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

    End Sub


    ''' <summary>
    ''' Any check or uncheck of either settlement-type box clears the alert's error message, so the
    ''' error disappears once the user changes the choice.
    ''' </summary>
    Private Sub Check_Detalhado_Checked(sender As Object, e As RoutedEventArgs) _
        Handles Check_Detalhado.Unchecked, Check_Detalhado.Checked,
                Check_Resumido.Unchecked, Check_Resumido.Checked

        Alerta_Tipo_Acerto.Mensagem_Erro = ""

    End Sub

#End Region

End Class
