' A WPF user control for creating or editing one product/service location, pairing a filial with a
' location, bound to a Classe_ProdServ_Localizacoes controller. The controller's Linha holds the
' row being edited and its Lista holds the rows shown by the parent panel. Saving updates that
' list in place and writes a log through Tela_Pai. A DirtyChecker watches Tela_Raiz: it enables
' the save button and guards the New and Back actions. It is restarted after each save, new row,
' load or filial lookup, so the current values count as unchanged.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Funcoes.Objetos
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Prod_Serv_Localizacoes
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Rotinas_VisualStyle
Imports S9_Utilitarios_Dados

Public Class UC_ProdServ_Localizacao_Nova_Localizacao

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below can subscribe. The same instance is the
    ''' DataContext, so the bindings read and write its Linha and detail objects.
    ''' </summary>
    WithEvents _Controlador As Classe_ProdServ_Localizacoes
    ''' <summary>
    ''' Created in the constructor. Its IsDirty state drives B_Gravar.IsEnabled through
    ''' DirtyChanged.
    ''' </summary>
    WithEvents _DChecker As DirtyChecker

    Sub New(Controlador As Classe_ProdServ_Localizacoes, Editando As Boolean)
        InitializeComponent()

        _Controlador = Controlador
        DataContext = _Controlador

        _Editando = Editando

        ' A nonzero Ordem means the row already exists, so only the title changes here. The
        ' Editando flag passed in is kept separately and only decides the initial focus.
        If Controlador.Linha.Ordem <> 0 Then Titulo.Text = "Editar Localização"

        _DChecker = New DirtyChecker
        _DChecker.Container = Tela_Raiz
    End Sub

    Public Event Fechou_Tela()


#Region "Gravar"

    ''' <summary>
    ''' Runs when B_Gravar validates a save. Setting e.Ocorreu_Erro tells the button the save
    ''' failed; every error path sets it before showing a dialog.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        Dim Controle As Object = B_Gravar

        Try
            ' Captured before Gravar_Linha, so the branches below see whether the row was new
            ' before the save.
            Dim Novo As Boolean = _Controlador.Linha.Ordem = 0

            ' Checks the Incluir right for a new row and the Editar right for an existing one, on
            ' the "Prod_Serv" area, for the current user.
            If Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Prod_Serv", If(Novo,
                                                                            Seguranca.Classe_Segurancas.Tipo_Funcao.Incluir,
                                                                            Seguranca.Classe_Segurancas.Tipo_Funcao.Editar),
                                                                            B_Gravar) = False Then
                e.Ocorreu_Erro = True
                Return
            End If

            _Controlador.Gravar_Linha()

            Dim Filial_Nova As View_Prod_Serv_Localizacoes
            Dim Filial_Alterada As View_Prod_Serv_Localizacoes


            If Novo Then

                ' A new row is read back from Contexto_Lista by the Ordem it got on saving, then
                ' appended to Lista.
                Filial_Nova = (From Prod_Local In _Controlador.Contexto_Lista.Set(Of View_Prod_Serv_Localizacoes)()
                             Where Prod_Local.Ordem = _Controlador.Linha.Ordem
                             Select Prod_Local).FirstOrDefault()

                _Controlador.Lista.Add(Filial_Nova)

            Else
                ' An edited row is found in Lista by Ordem, and Linha's values are copied into
                ' that same object, so the list keeps its instance. If none matches, the list is
                ' left unchanged.
                Filial_Alterada = (From Item As View_Prod_Serv_Localizacoes In _Controlador.Lista
                                 Where Item.Ordem = _Controlador.Linha.Ordem).FirstOrDefault

                If Filial_Alterada IsNot Nothing Then
                    Transfere_Dados(_Controlador.Linha, Filial_Alterada)
                End If
            End If


            ' Lista is notified by name even after an in-place add or copy, so the bindings that
            ' depend on it and on Lista_Tem_Registros refresh.
            _Controlador.Envia_Propriedade_Alterada("Lista")
            _Controlador.Envia_Propriedade_Alterada("Lista_Tem_Registros")

            ' Restarted after a successful save, so the saved values become the clean state and
            ' B_Gravar turns disabled.
            _DChecker.Start()
            Dim String_Log As String
            String_Log = "Ordem: " & _Controlador.Linha.Ordem &
                         ". Filial: " & _Controlador.Detalhe_Filial.Valor_Detalhe &
                         ". Localização; " & _Controlador.Detalhe_Localizacao.Valor_Detalhe &
                         "."

            If Novo Then
                Tela_Pai.Tela_Pai.Grava_Log("Gravou uma localização." & String_Log, S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Incluir)
            Else
                Tela_Pai.Tela_Pai.Grava_Log("Alterou uma localização." & String_Log, S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Editar)
            End If

        Catch ex As Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True

            ' Maps the blank field name to its text box, which gets the error text and the
            ' dialog's focus. Any other name leaves focus on B_Gravar.
            Select Case ex.Nome_Campo
                Case "Filial"
                    Controle = TextBox_Filial_Codigo
                    TextBox_Filial_Codigo.Mensagem_Erro = ex.Message
                Case "Localização"
                    Controle = TextBox_Localizacao_Codigo
                    TextBox_Localizacao_Codigo.Mensagem_Erro = ex.Message
            End Select

            Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Message, Controle:=Controle)

        Catch ex As Campo_Incorreto
            e.Ocorreu_Erro = True
            Dim Mensagem_Erro As String
            Mensagem_Erro = "Esta combinação de Filial e Localização já foi gravada para este produto."
            ' Only "Filial Ja Existe" gets a target box. The fixed duplicate message is shown
            ' whatever the name.
            Select Case ex.Nome_Campo
                Case "Filial Ja Existe"
                    Controle = TextBox_Filial_Codigo
                    TextBox_Filial_Codigo.Mensagem_Erro = Mensagem_Erro
            End Select
            Exibir(Tela_Raiz, Tela_em_Si, "Atenção", Mensagem_Erro, Controle:=Controle)

        Catch ex As Exception
            e.Ocorreu_Erro = True

            Exibir(Tela_Raiz, Tela_em_Si, "Erro", ex.Message, Controle:=B_Gravar)

        End Try

    End Sub

    ''' <summary>
    ''' Asks before discarding unsaved changes, then starts a blank row and restarts the checker on
    ''' it.
    ''' </summary>
    Private Sub B_Novo_Click() Handles B_Novo.Click

        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") = False Then
            Exit Sub
        End If

        _Editando = False
        _Controlador.Nova_Linha()

        _DChecker.Start()

        TextBox_Filial_Codigo.Focus()

    End Sub

#End Region

#Region "Stents"

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") = False Then
            Exit Sub
        End If

        ' Fechou_Tela is raised only in the callback that runs after the 300 ms hide animation.
        Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False)

    End Sub

    Private Sub TextBox_Filial_Codigo_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles TextBox_Filial_Codigo.Clicou_Lupa

        _Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_em_Si,
                                       "Filiais - Busca", TextBox_Localizacao_Codigo,
                                       Nothing, TextBox_Filial_Codigo.Text,
                                       Nothing, Nothing, Nothing, "",
                                       {"Nome", "Código"}, Nothing, Nothing,
                                       TextBox_Filial_Codigo)

        ' Selecionar's search screen is looked for among Tela_Raiz.Children by exact type, so a
        ' subclass would not match. If none is found, no resize handlers are attached.
        Dim Tela_Selecao As Tela_Busca_Basicos(Of Filiais, Filiais) = (From telas As UIElement In Tela_Raiz.Children
                                     Where telas.GetType Is GetType(Tela_Busca_Basicos(Of Filiais, Filiais))
                                     Select telas).FirstOrDefault

        If Tela_Selecao IsNot Nothing Then

            Dim Left_Final As Decimal
            Dim Top_Final As Decimal
            ' Left_Final becomes the height and Top_Final the width. With a padding of 10 on every
            ' side, the control grows to 412 high by 528 wide.
            Left_Final = 392 + (Tela_Selecao.Padding.Top + Tela_Selecao.Padding.Bottom)
            Top_Final = 508 + (Tela_Selecao.Padding.Right + Tela_Selecao.Padding.Left)

            ' When the search screen unloads, the control shrinks back to Tela_Raiz's minimum
            ' height and width over 100 ms.
            AddHandler Tela_Selecao.Unloaded, Sub()
                                                  Animar_Altura(Me, CInt(ActualHeight), CInt(Tela_Raiz.MinHeight), , 100, 0, Sub() Me.Height = Tela_Raiz.MinHeight, True)
                                                  Animar_Largura(Me, CInt(ActualWidth), CInt(Tela_Raiz.MinWidth), , 100, 0, Sub() Me.Width = Tela_Raiz.MinWidth, True)
                                              End Sub

            AddHandler Tela_Selecao.Loaded, Sub()
                                                Animar_Altura(Me, CInt(ActualHeight), CInt(Left_Final), , 100, 0, Sub() Me.Height = Left_Final)
                                                Animar_Largura(Me, CInt(ActualWidth), CInt(Top_Final), , 100, 0, Sub() Me.Width = Top_Final)
                                            End Sub
        End If

    End Sub

    Private Sub TextBox_Localizacao_Codigo_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles TextBox_Localizacao_Codigo.Clicou_Lupa

        _Controlador.Detalhe_Localizacao.Selecionar(Tela_Raiz, Tela_em_Si,
                                       "Localizações - Busca", B_Gravar,
                                       Nothing, TextBox_Localizacao_Codigo.Text,
                                       Nothing, Nothing, Nothing, "",
                                       {"Nome", "Código"}, Nothing, Nothing,
                                       TextBox_Localizacao_Codigo)

        ' Same lookup and resize as the filial search, for the location search screen.
        Dim Tela_Selecao As Tela_Busca_Basicos(Of Localizacoes, Localizacoes) = (From telas As UIElement In Tela_Raiz.Children
                                         Where telas.GetType Is GetType(Tela_Busca_Basicos(Of Localizacoes, Localizacoes))
                                         Select telas).FirstOrDefault

        If Tela_Selecao IsNot Nothing Then

            Dim Left_Final As Decimal
            Dim Top_Final As Decimal
            Left_Final = 392 + (Tela_Selecao.Padding.Top + Tela_Selecao.Padding.Bottom)
            Top_Final = 508 + (Tela_Selecao.Padding.Right + Tela_Selecao.Padding.Left)

            AddHandler Tela_Selecao.Unloaded, Sub()
                                                  Animar_Altura(Me, CInt(ActualHeight), CInt(Tela_Raiz.MinHeight), , 100, 0, Sub() Me.Height = Tela_Raiz.MinHeight, True)
                                                  Animar_Largura(Me, CInt(ActualWidth), CInt(Tela_Raiz.MinWidth), , 100, 0, Sub() Me.Width = Tela_Raiz.MinWidth, True)
                                              End Sub

            AddHandler Tela_Selecao.Loaded, Sub()
                                                Animar_Altura(Me, CInt(ActualHeight), CInt(Left_Final), , 100, 0, Sub() Me.Height = Left_Final)
                                                Animar_Largura(Me, CInt(ActualWidth), CInt(Top_Final), , 100, 0, Sub() Me.Width = Top_Final)
                                            End Sub
        End If

    End Sub

    Private Sub Tela_ProdServ_Lancar_Localizacoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front; Case Else clears it so other keys still bubble.
        e.Handled = True

        Select Case e.Key

            Case Key.F2
                'Se pode gravar chama o botão gravar
                If B_Gravar.IsEnabled Then
                    ' Focusing the button first takes focus off the text box being edited. For the
                    ' filial box, that runs its LostFocus handler and pushes its text to the
                    ' binding before Gravar runs.
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If

            Case Key.F5
                'Se pode fazer novo chama o click do botão novo
                If B_Novo.IsEnabled Then B_Novo_Click()

            Case Key.Escape
                If B_Voltar.IsEnabled Then B_Voltar_Click()

            Case Else
                e.Handled = False

        End Select

    End Sub

    Private _Editando As Boolean = False

    ''' <summary>
    ''' The Static flag is kept per instance, so a repeated Loaded, for example after the control is
    ''' re-added to the tree, does not move focus or reset the checker again.
    ''' </summary>
    Private Sub Tela_ProdServ_Lancar_Localizacoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Static _jaexecutou As Boolean

        If _jaexecutou Then Exit Sub
        _jaexecutou = True

        ' An edited row already has its filial, so focus starts on the location.
        If _Editando Then
            TextBox_Localizacao_Codigo.Focus()
        Else
            TextBox_Filial_Codigo.Focus()
        End If

        _DChecker.Start()

    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged

        ' Saving is possible only while the checker reports unsaved changes.
        B_Gravar.IsEnabled = _DChecker.IsDirty

    End Sub

    ''' <summary>
    ''' Save logging goes through Tela_Pai.Tela_Pai.
    ''' </summary>
    Public Property Tela_Pai As ProdServLocalizacaoPanel

#End Region

    Private Sub TextBox_Filial_Codigo_LostFocus(sender As Object, e As RoutedEventArgs) Handles TextBox_Filial_Codigo.LostFocus

        ' Pushes the typed text to the bound source now, so Detalhe_Filial reflects it before it
        ' is read below.
        TextBox_Filial_Codigo.GetBindingExpression(TextBox.TextProperty).UpdateSource()

        If _Controlador.Detalhe_Filial.Valor_Salvar IsNot Nothing Then

            ' Nothing or 0 means no filial was resolved, so no lookup is made.
            If _Controlador.Detalhe_Filial.Valor_Salvar = 0 Then Exit Sub

            ' Paused so that changes Acha1_Por_Filial makes to the bound data are not counted as
            ' user edits. On a False result, only the pause is lifted.
            _DChecker.Pausado = True
            If _Controlador.Acha1_Por_Filial(_Controlador.Linha.Ordem_Filial) = False Then
                _DChecker.Pausado = False
                Exit Sub
            End If

            ' On success the checker restarts, so the values loaded for that filial become the
            ' clean state.
            _DChecker.Start()

        End If

    End Sub

End Class
