' Lets the user build a list of product-category filters for a mail-campaign selection. The
' category can be classes, families, groups, subclasses or one of three configurable search
' fields. Everything goes through Tela_Pai: its root and current screens host the dialogs, and its
' Controlador_MalaDireta_Selecao holds the current Tipo, the pending Tipo_Filtro and
' Lista_Tipos_Filtros. A code typed into Buscar_Tipos, or picked on its search screen, becomes
' Tipo_Filtro. The add button asks the controller to append that filter to the list, and the
' remove button deletes the selected filters after confirmation.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Utilitarios_Dados
Imports JaltaRio_Funcoes
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Excecao
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador

Partial Public Class UC_MalaDireta_Email_Selecao_Tipo_Produtos

    ''' <summary>
    ''' Must be assigned by the hosting screen before any handler runs, since every handler
    ''' dereferences it without a check.
    ''' </summary>
    Public Property Tela_Pai As Tela_MalaDireta_Email_Selecao

    Private Sub B_Apagar_Produto_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Produto.Click

        ' With nothing selected, the user only gets an informational dialog tied to the remove
        ' button, and nothing is removed.
        If Lista_Tipo_Produtos.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, _
                           Tela_Pai.Tela_Em_Si, _
                           "Remover", _
                           "Selecione ao menos um filtro para remover.", , , , , _
                           Tamanhos_Dialogo_Modal.Pequeno, , _
                           B_Apagar_Produto)
            Return
        End If

        ' The confirmation defaults to "Não", and removal happens only later, in the
        ' Dialogo_Concluido callback.
        Dim d As New Dialogo(Tela_Pai.Tela_Raiz, _
                             Tela_Pai.Tela_Em_Si, _
                             "Remover", _
                             "Deseja realmente remover o(s) filtro(s) selecionado(s)?", _
                             {"Sim", "Não"}, _
                             {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, _
                             , "Não", Tamanhos_Dialogo_Modal.Pequeno, , B_Apagar_Produto)

        ' Copied into a new list now, so the callback removes the items that were selected when
        ' the button was clicked.
        Dim Itens_Selecionados As List(Of Classe_Mala_Direta_Selecao.Valores) = Lista_Tipo_Produtos.SelectedItems.Cast(Of Classe_Mala_Direta_Selecao.Valores).ToList

        AddHandler d.Dialogo_Concluido, _
            Sub(d2 As Dialogo, sender_filho As Dialogo_Concluido_EventArgs)

                ' Only the "Não" answer cancels; any other selected button proceeds with the
                ' removal.
                If d2.Botao_Selecionado = "Não" Then Exit Sub

                ' Removal works on the controller's collection, not on the list control directly.
                Observable.RemoveRange(Tela_Pai.Controlador_MalaDireta_Selecao.Controlador_Selecao.Lista_Tipos_Filtros, _
                                       Itens_Selecionados)

                ' When the list control shows no items after removal, focus moves to the add
                ' button so the user can start a new filter.
                If Lista_Tipo_Produtos.Items.Count = 0 Then Me.B_Adicionar_Valor.Focus()

            End Sub

    End Sub

    ''' <summary>
    ''' Opens the search screen for the entity that matches the controller's current Tipo, limited
    ''' to records with Ordem greater than zero. The three Pesquisa titles come from the product
    ''' configuration labels. Any Tipo outside these seven cases does nothing.
    ''' </summary>
    Private Sub Buscar_Tipos_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Buscar_Tipos.Clicou_Lupa

        Select Case Tela_Pai.Controlador_MalaDireta_Selecao.Tipo

            Case Tipos_Produtos_Tipos.Classes
                Exibir_Tela_Busca_Basico(Of Classes)("Classes - Busca",
                                                     Function(F As Classes) F.Ordem > 0)

            Case Tipos_Produtos_Tipos.Familias
                Exibir_Tela_Busca_Basico(Of Familias)("Famílias - Busca",
                                                     Function(F As Familias) F.Ordem > 0)

            Case Tipos_Produtos_Tipos.Grupos
                Exibir_Tela_Busca_Basico(Of Grupos)("Grupos - Busca",
                                                    Function(F As Grupos) F.Ordem > 0)

            Case Tipos_Produtos_Tipos.Subclasses
                Exibir_Tela_Busca_Basico(Of Subclasses)("Subclasses - Busca",
                                                        Function(F As Subclasses) F.Ordem > 0)

            Case Tipos_Produtos_Tipos.Pesquisa_1
                Exibir_Tela_Busca_Basico(Of Pesquisa1)(Ambiente.Configuracao_Produto.PESQUISA_1 & " - Busca",
                                                        Function(F As Pesquisa1) F.Ordem > 0)

            Case Tipos_Produtos_Tipos.Pesquisa_2
                Exibir_Tela_Busca_Basico(Of Pesquisa2)(Ambiente.Configuracao_Produto.PESQUISA_2 & " - Busca",
                                                        Function(F As Pesquisa2) F.Ordem > 0)

            Case Tipos_Produtos_Tipos.Pesquisa_3
                Exibir_Tela_Busca_Basico(Of Pesquisa3)(Ambiente.Configuracao_Produto.PESQUISA_3 & " - Busca",
                                                       Function(F As Pesquisa3) F.Ordem > 0)

        End Select

    End Sub

    Private Sub Buscar_Tipos_LostFocus(sender As Object, e As RoutedEventArgs) Handles Buscar_Tipos.LostFocus

        ' OrElse short-circuits, so CInt runs only on text that IsNumeric accepted. For example,
        ' "abc", blank or "0" clears the box and resets Tipo_Filtro to an empty Valores, not
        ' Nothing, while "12" continues.
        If Buscar_Tipos.Text.Trim.Length = 0 OrElse
           Not IsNumeric(Buscar_Tipos.Text) OrElse
           CInt(Buscar_Tipos.Text) = 0 Then

            Buscar_Tipos.Text = ""
            Me.Tela_Pai.Controlador_MalaDireta_Selecao.Tipo_Filtro = New Classe_Mala_Direta_Selecao.Valores

            Exit Sub

        End If

        Dim _Codigo As Integer = CInt(Buscar_Tipos.Text)

        ' Skips reloading when the typed code is already loaded, as happens after the search
        ' screen has set Tipo_Filtro and focus leaves the box.
        If Me.Tela_Pai.Controlador_MalaDireta_Selecao.Tipo_Filtro IsNot Nothing AndAlso _
           Me.Tela_Pai.Controlador_MalaDireta_Selecao.Tipo_Filtro.Codigo = _Codigo Then _
            Exit Sub


        ' Otherwise the controller looks up the filter by the typed code.
        Me.Tela_Pai.Controlador_MalaDireta_Selecao.Carregar_Tipo_Filtro(_Codigo)

    End Sub

    ''' <summary>
    ''' On success, focus returns to the search box and the handler exits before the dialog. Any
    ''' exception instead ends in an "Atenção" dialog that focuses Controle_Campo.
    ''' </summary>
    Private Sub B_Adicionar_Valor_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Valor.Click

        Dim _Erro_Mensagem As String = ""
        Dim Controle_Campo As Control = B_Adicionar_Valor

        Try
            Tela_Pai.Controlador_MalaDireta_Selecao.Adicionar_Filtro_Tipo_Lista()
            Me.Buscar_Tipos.Focus()
            Exit Sub

        Catch ex_campoobrigatorio As Excecoes.Validacao.Campo_Obrigatorio_Branco
            _Erro_Mensagem = ex_campoobrigatorio.Message
            ' A blank "Código" marks the search box with an error message and makes it the focus
            ' target. Blank errors for other fields keep the add button as the target.
            If ex_campoobrigatorio.Nome_Campo = "Código" Then
                Buscar_Tipos.Mensagem_Erro = ex_campoobrigatorio.Message
                Controle_Campo = Buscar_Tipos
            End If
        Catch ex_campoincorreto As Excecoes.Validacao.Campo_Incorreto
            _Erro_Mensagem = ex_campoincorreto.Message
            ' An invalid "Filtro" puts a warning, not an error, on the search box.
            If ex_campoincorreto.Nome_Campo = "Filtro" Then
                Buscar_Tipos.Mensagem_Atencao = ex_campoincorreto.Message
                Controle_Campo = Buscar_Tipos
            End If
        Catch Ex As Exception
            ' Any other exception just shows its message, and focus stays on the add button.
            _Erro_Mensagem = Ex.Message
        End Try


        Dialogo.Exibir(Tela_Pai.Tela_Raiz, _
                    Tela_Pai.Tela_Em_Si, _
                    "Atenção", _
                    _Erro_Mensagem, , , , , _
                    Tamanhos_Dialogo_Modal.Pequeno, , _
                    Controle_Campo)

    End Sub

    ''' <summary>
    ''' Opens the basic search screen for Entidade, passing the current box text and the Predicado
    ''' filter.
    ''' </summary>
    Private Sub Exibir_Tela_Busca_Basico(Of Entidade As {New, BindableBase, INotifyPropertyChanged})(ByVal Titulo As String, ByVal Predicado As System.Linq.Expressions.Expression(Of Func(Of Entidade, Boolean)))

        Dim Tela As New Tela_Busca_Basicos(Of Entidade, Entidade)(Me.Tela_Pai.Tela_Raiz, _
                                                                  Me.Tela_Pai.Tela_Em_Si, _
                                                                  Titulo, _
                                                                  Me.B_Adicionar_Valor, _
                                                                  , _
                                                                  Me.Buscar_Tipos.Text, _
                                                                  , _
                                                                  Predicado, , , , , , _
                                                                  Me.Buscar_Tipos)
        AddHandler Tela.Selecionou_Entidade, _
            Sub(Entidades As List(Of Entidade))

                ' An empty selection leaves Tipo_Filtro unchanged, and only the first selected
                ' entity is used.
                If Entidades.Count = 0 Then Exit Sub

                Dim E_Selecionado As Entidade = Entidades.FirstOrDefault

                ' Ordem, Codigo and Nome are read by reflection because the generic constraint
                ' does not expose them. Every entity type used above must have these public
                ' properties, or GetProperty returns Nothing and GetValue throws. Tipo stores the
                ' controller's Tipo as converted by Ex_Enumeradores.Ler_Codigo.
                Me.Tela_Pai.Controlador_MalaDireta_Selecao.Tipo_Filtro = _
                      New Classe_Mala_Direta_Selecao.Valores() With {.Ordem = CInt(E_Selecionado.GetType.GetProperty("Ordem").GetValue(E_Selecionado)), _
                                            .Codigo = CInt(E_Selecionado.GetType.GetProperty("Codigo").GetValue(E_Selecionado)), _
                                            .Nome = CStr(E_Selecionado.GetType.GetProperty("Nome").GetValue(E_Selecionado)), _
                                            .Tipo = Ex_Enumeradores.Ler_Codigo(Me.Tela_Pai.Controlador_MalaDireta_Selecao.Tipo)}
            End Sub

    End Sub

End Class
