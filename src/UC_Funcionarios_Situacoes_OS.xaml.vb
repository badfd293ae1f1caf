' A user control that manages the work-order situations linked to the employee shown on the parent
' screen. The add button opens a search window. Each entity the user picks there goes to the
' parent's situations controller, and any error texts it returns are joined into one warning. The
' remove button needs a selection and a confirmation. It then writes an activity log entry and
' removes each selected row by its order value. Tela_Pai must be set before either button is used,
' because every handler reaches the controller, root screen and checker through it.
Imports JaltaRio_Funcoes
Imports System.Windows
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports JaltaRio_Classe_Dados
Imports S9_Funcoes
Imports S9_Recursos
Imports S9_Utilitarios_Dados
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Classe_Dados.Util.Crescimento_Painel

Partial Public Class UC_Funcionarios_Situacoes_OS

    Public Property Tela_Pai As Tela_Funcionarios

    ''' <summary>
    ''' Declared WithEvents so the search window's Selecionou_Entidade event reaches the handler
    ''' below. Each add click replaces it with a new instance.
    ''' </summary>
    Private WithEvents _Busca_Situacoes As Tela_Busca_Basicos(Of Configuracoes_Ordem_Servico_Situacoes, Configuracoes_Ordem_Servico_SituacoesBase)
    'Situacoes_OS


    Private Sub B_Adicionar_Situacao_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Situacao.Click

        Tela_Pai.DChecker.Forcar_Carregar(True)
        ' The search works over Nome_Situacao and Ordem and shows one sortable, read-only
        ' "Situação" text column, 300 wide, bound to Nome_Situacao.
        _Busca_Situacoes = New Tela_Busca_Basicos(Of Configuracoes_Ordem_Servico_Situacoes, Configuracoes_Ordem_Servico_SituacoesBase)(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Situações de O.S. - Busca", B_Adicionar_Situacao, _
                                                                                                                                         Nothing, "", Nothing, Nothing, _
                                                                                                                                         {"Nome_Situacao", _
                                                                                                                                          "Ordem"}, "Nome_Situacao", {"Situação"}, Nothing, Nothing, B_Adicionar_Situacao, True, False, _
                                                                                                                                          {New JaltaRioControls.JaltaRioDataGridColuna_Texto With {.IsReadOnly = True, .Header = "Situação", .Binding = New System.Windows.Data.Binding("Nome_Situacao"), .ClipboardContentBinding = New System.Windows.Data.Binding("Nome_Situacao") _
        , .CanUserSort = True, .SortMemberPath = "Nome_Situacao", .Width = 300, .TextAlignment = TextAlignment.Left _
        }})


    End Sub

    Private Sub _Busca_Situacoes_Selecionou_Entidade(ByVal Entidades_Selecionada As System.Collections.Generic.List(Of S9_Classe_Dados.Configuracoes_Ordem_Servico_Situacoes)) Handles _Busca_Situacoes.Selecionou_Entidade

        ' A Nothing or empty selection ends here, so no controller call is made and no dialog is
        ' shown.
        If Entidades_Selecionada Is Nothing OrElse Entidades_Selecionada.Count = 0 Then Exit Sub

        Dim Erros As String = ""
        Dim Erro As String

        For Each Sit In Entidades_Selecionada

            ' Adiciona_Situacao returns a message, and only non-blank messages are treated as
            ' errors.
            Erro = Tela_Pai.Controlador.Controlador_Situacoes_OS.Adiciona_Situacao(Sit)

            If Erro.Trim.Length > 0 Then
                ' A line break is added only between messages. For example, errors "A" then "B"
                ' give "A", a newline, "B", with no leading break.
                Erros &= If(Erros.Trim.Length > 0, vbNewLine, "") & Erro
            End If

        Next

        ' Every selected entity is passed to the controller before any warning appears, and all
        ' failures are shown together in a single dialog.
        If Erros.Trim.Length > 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Erros, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Adicionar_Situacao)
        End If


    End Sub

    Private Sub B_Apagar_Situacao_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Situacao.Click

        ' With nothing selected, the user is told so and no confirmation dialog is built.
        If Lista_Entradas.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos uma situação para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Apagar_Situacao)
            Exit Sub

        End If

        Tela_Pai.DChecker.Forcar_Carregar(True)

        Dim Dl As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover", _
                              "Deseja realmente remover a(s) situação(ões) selecionada(s)?", _
                              {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, _
                              False, "Não", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Apagar_Situacao)

        ' The removal runs only when the dialog completes. "Não" is also the default button, and
        ' it aborts with nothing logged or removed.
        AddHandler Dl.Dialogo_Concluido, _
                  Sub(d As Dialogo, args As Dialogo_Concluido_EventArgs)

                      If d.Botao_Selecionado = "Não" Then Exit Sub

                      ' The selection is copied into a list so the loop works on a fixed set while
                      ' the controller's list changes.
                      Dim Lista As New List(Of View_Funcionarios_Situacoes_OS)(Lista_Entradas.SelectedItems.Cast(Of View_Funcionarios_Situacoes_OS)())


                      ' The message uses the selected count and the parent's current row. For
                      ' example, two rows give "Apagou 2 situação(ções) de O.S. do funcionário
                      ' Ordem:… Código:… Apelido:…".
                      Dim Mensagem_Atividade As String = "Apagou " & Lista.Count & " situação(ções) de O.S. do funcionário " & _
                                                                                    "Ordem:" & Tela_Pai.Controlador.Linha.Ordem & _
                                                                                    " Código:" & Tela_Pai.Controlador.Linha.Codigo & _
                                                                                    " Apelido:" & Tela_Pai.Controlador.Linha.Apelido

                      ' The log entry is written before any removal, so it records the count the
                      ' user confirmed.
                      S9_Classe_Dados.Util.Log.Log.Escrever(Util.Log.[Enum].Modulo.Cadastros, Util.Log.[Enum].Telas.Funcionarios, Util.Log.[Enum].Acao_BASICO.Apagou, Mensagem_Atividade)


                      For Each Item In Lista
                          Tela_Pai.Controlador.Controlador_Situacoes_OS.Remove_Situacao(Item.Ordem_Situacao_OS)
                      Next

                      ' When no situations remain, focus returns to the add button instead of the
                      ' remove button given to the dialog.
                      If Tela_Pai.Controlador.Controlador_Situacoes_OS.Lista.Count = 0 Then
                          d.Retorno_Foco = Me.B_Adicionar_Situacao

                      End If

                  End Sub


    End Sub

End Class
