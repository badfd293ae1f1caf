' Lets the user enter a new promotional price for a product, or edit the current one, and save it.
' The parent view supplies the screens and the log, and the shared controller holds the row being
' edited and its branch lookup. A DirtyChecker watches the control's editors and turns the save
' button on and off. Saving runs in the button's Valida_Gravacao event, which checks the user's
' rights, writes the row, reloads the list, restarts the checker and writes an audit log. The
' "new" action clears the row but first keeps the fields whose labels are pinned, then puts them
' back.
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Classe_Dados.Excecoes
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Excecao
Imports S9_Excecao.Excecoes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Relatorio
Imports S9_Funcoes.Seguranca
Imports S9_Recursos
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados.Base_Classes.Classes_Base


Public Class PromotionalPriceControl
#Region " Declarações "
    ''' <summary>
    ''' Used to remove this control when leaving, and through its own Tela_Pai to reach the root
    ''' screens for dialogs and to write the log.
    ''' </summary>
    Private _Tela_Pai As ProductPromotionsView
    Private _Controlador_ProdServ As Classe_ProdServ
    ''' <summary>
    ''' Declared WithEvents so that _DChecker_DirtyChanged can handle its DirtyChanged event.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker
#End Region

#Region " Construtor "
    Public Sub New(Tela_Pai As ProductPromotionsView,
                   Controlador_ProdServ As Classe_ProdServ)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _Tela_Pai = Tela_Pai
        _Controlador_ProdServ = Controlador_ProdServ

        'Inicializa Dirty
        _DChecker = New DirtyChecker
        ' The checker watches the controls inside Tela_Raiz, and its DirtyChanged event drives
        ' whether B_Gravar is enabled.
        _DChecker.Container = Tela_Raiz

        'Altera o valor
        _Controlador_ProdServ.Controlador_Promocional.Preco_Atual = 0
    End Sub
#End Region

#Region " Implementação Ribbon "
    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' If the user does not confirm leaving while there are unsaved changes, the control stays
        ' open and nothing is removed.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, _
                                                      "Existem alterações não gravadas. Deseja sair assim mesmo?", _
                                                      False) Then
            Exit Sub
        End If

        ' Asks the parent to take this control off screen; this runs only after the check above
        ' lets it through.
        _Tela_Pai.Retira_Novo_Promocional()
    End Sub

#End Region

#Region " Eventos Form "
    Private Sub Busca_Filial_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Filial.Clicou_Lupa
        ' Opens the branch search on the parent's root screens, seeded with the text already typed
        ' in Busca_Filial and given the field names Nome, Codigo and Ordem; the chosen branch is
        ' passed back through Busca_Filial.
        _Controlador_ProdServ.Controlador_Promocional.Detalhe_Filial.Selecionar(_Tela_Pai.Tela_Pai.Tela_Raiz,
                                                                                Tela_Em_Si,
                                                                                "Filiais - Busca",
                                                                                Busca_Filial,
                                                                                Nothing,
                                                                                Busca_Filial.Text,
                                                                                Nothing,
                                                                                Nothing,
                                                                                New String() {"Nome", "Codigo", "Ordem"},
                                                                                "",
                                                                                Nothing,
                                                                                Nothing,
                                                                                New Thickness(200, 70, 200, 70),
                                                                                Busca_Filial,
                                                                                False,
                                                                                False,
                                                                                ,
                                                                                Nothing,
                                                                                0,
                                                                                True,
                                                                                True,
                                                                                True,
                                                                                "")
    End Sub

#End Region

#Region " Eventos Dirty Checker "
    Private Sub _DChecker_DirtyChanged(sender As Object, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Save is available only while there are changes not yet written, so a clean form cannot
        ' be saved again.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

#End Region

#Region " Eventos Controles "
    Private Sub Tabela_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles Tabela.SelectionChanged
        ' Every change of price table looks the price up again, so the price shown follows the
        ' table that is selected.
        _Controlador_ProdServ.Controlador_Promocional.Acha_Preco()
    End Sub

    ''' <summary>
    ''' Handles the button's validation step; setting e.Ocorreu_Erro to True on any failure tells
    ''' B_Gravar that the save did not go through.
    ''' </summary>
    Private Sub B_Gravar_Gravando_Exibido(sender As Object, e As _
                                          Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        ' Default focus target for the error dialogs; it stays B_Novo when the failing field name
        ' matches none of the cases below.
        Dim Foco As Control = B_Novo
        Try
            'Verifica a segurança
            Dim Incluindo As Boolean = _Controlador_ProdServ.Controlador_Promocional.Linha.Ordem = 0
            If Not Classe_Segurancas.Consultar_Seguranca(Usuario_Atual.Instancia.Ordem, _
                                                         "Prod_Serv", _
                                                         If(Incluindo,
                                                            Classe_Segurancas.Tipo_Funcao.Gravar,
                                                            Classe_Segurancas.Tipo_Funcao.Editar),
                                                         B_Gravar,
                                                         "",
                                                         True) Then

                ' With no permission the method stops before anything is written, and the button
                ' is told the save failed.
                e.Ocorreu_Erro = True
                Exit Sub
            End If

            B_Novo.Focus()
            ' Writes the row, reloads the promotion list, then restarts the checker, the same as
            ' after Nova_Linha and on first load.
            _Controlador_ProdServ.Controlador_Promocional.Gravar_Linha()
            _Controlador_ProdServ.Controlador_Promocional.Pesquisar(True)
            _DChecker.Start()

            ' Incluindo was worked out before the save, so the log text reflects the row's state
            ' before writing, while the Ordem in the message is read from Linha after
            ' Gravar_Linha.
            If Incluindo Then
                ' Log 
                _Tela_Pai.Tela_Pai.Grava_Log("Gravou uma promoção - Ordem " &
                _Controlador_ProdServ.Controlador_Promocional.Linha.Ordem, Tipo_Log.Auditoria)
            Else
                ' Log 
                _Tela_Pai.Tela_Pai.Grava_Log("Alterou uma promoção - Ordem " &
                _Controlador_ProdServ.Controlador_Promocional.Linha.Ordem, Tipo_Log.Alteração)
            End If

        Catch ex1 As Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True

            ' Maps the reported field name to its editor, shows the message on that editor and
            ' moves the dialog's focus there; any other name still shows the dialog, with focus on
            ' B_Novo.
            Select Case ex1.Nome_Campo
                Case "Filial"
                    Foco = Busca_Filial
                    Busca_Filial.Mensagem_Erro = ex1.Message
                Case "Tabela de Preços"
                    Foco = Tabela
                    Tabela.Mensagem_Erro = ex1.Message
                Case "Data Inicial"
                    Foco = Data_Inicial
                    Data_Inicial.Mensagem_Erro = ex1.Message
                Case "Data Final"
                    Foco = Data_Final
                    Data_Final.Mensagem_Erro = ex1.Message
                Case "Preço"
                    Foco = Preco_Promocional
                    Preco_Promocional.Mensagem_Erro = ex1.Message
            End Select
            Dialogo.Exibir(_Tela_Pai.Tela_Pai.Tela_Raiz,
                           _Tela_Pai.Tela_Pai.Tela_Em_Si,
                           "Atenção",
                           ex1.Message,
                           Nothing,
                           Nothing,
                           False,
                           "",
                           Tamanhos_Dialogo_Modal.Minimo,
                           Nothing,
                           Foco,
                           Nothing,
                           "",
                           TextAlignment.Center,
                           False,
                           True,
                           False)

        Catch ex2 As Campo_Incorreto
            e.Ocorreu_Erro = True

            ' Same mapping as for a blank required field, here for a field whose value was
            ' rejected.
            Select Case ex2.Nome_Campo
                Case "Filial"
                    Foco = Busca_Filial
                    Busca_Filial.Mensagem_Erro = ex2.Message
                Case "Tabela de Preços"
                    Foco = Tabela
                    Tabela.Mensagem_Erro = ex2.Message
                Case "Data Inicial"
                    Foco = Data_Inicial
                    Data_Inicial.Mensagem_Erro = ex2.Message
                Case "Data Final"
                    Foco = Data_Final
                    Data_Final.Mensagem_Erro = ex2.Message
                Case "Preço"
                    Foco = Preco_Promocional
                    Preco_Promocional.Mensagem_Erro = ex2.Message
            End Select
            Dialogo.Exibir(_Tela_Pai.Tela_Pai.Tela_Raiz,
                           _Tela_Pai.Tela_Pai.Tela_Em_Si,
                           "Atenção",
                           ex2.Message,
                           Nothing,
                           Nothing,
                           False,
                           "",
                           Tamanhos_Dialogo_Modal.Minimo,
                           Nothing,
                           Foco,
                           Nothing,
                           "",
                           TextAlignment.Center,
                           False,
                           True,
                           False)


        Catch ex3 As Falha_Insercao
            e.Ocorreu_Erro = True
            ' Looks three InnerException levels down for the constraint name UN_Prod_Serv_Promocao
            ' and, when found, replaces the raw message with one saying a promotion already exists
            ' for this period.
            If ex3.InnerException.InnerException.InnerException.Message.Contains("UN_Prod_Serv_Promocao") Then

                Dialogo.Exibir(_Tela_Pai.Tela_Pai.Tela_Raiz,
                               _Tela_Pai.Tela_Pai.Tela_Em_Si,
                               "Atenção",
                               "Já existe uma promoção lançada para este periodo. Favor verificar.",
                               Nothing,
                               Nothing,
                               False,
                               "",
                               Tamanhos_Dialogo_Modal.Minimo,
                               Nothing,
                               Foco,
                               Nothing,
                               "",
                               TextAlignment.Center,
                               False,
                               True,
                               False)
            Else
                ' Any other insertion failure shows the exception's own message.
                Dialogo.Exibir(_Tela_Pai.Tela_Pai.Tela_Raiz,
                               _Tela_Pai.Tela_Pai.Tela_Em_Si,
                               "Atenção",
                               ex3.Message,
                               Nothing,
                               Nothing,
                               False,
                               "",
                               Tamanhos_Dialogo_Modal.Minimo,
                               Nothing,
                               Foco,
                               Nothing,
                               "",
                               TextAlignment.Center,
                               False,
                               True,
                               False)
            End If
        Catch ex As Exception
            ' Any other error also marks the save as failed and shows its message; no field is
            ' marked.
            e.Ocorreu_Erro = True
            Dialogo.Exibir(_Tela_Pai.Tela_Pai.Tela_Raiz,
                           _Tela_Pai.Tela_Pai.Tela_Em_Si,
                           "Atenção",
                           ex.Message,
                           Nothing,
                           Nothing,
                           False,
                           "",
                           Tamanhos_Dialogo_Modal.Minimo,
                           Nothing,
                           Foco,
                           Nothing,
                           "",
                           TextAlignment.Center,
                           False,
                           True,
                           False)
        End Try
    End Sub


    Private Sub UC_ProdServ_Promocional_Novo_Preco_Promocional_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Keys are marked handled by default, and Case Else clears the flag again so other keys
        ' keep their normal behavior.
        e.Handled = True

        'Outros atalhos
        Select Case e.Key
            Case Key.Escape
                ' Esc leaves, F2 saves and F5 starts a new row, each only while the matching
                ' button is enabled, so shortcuts cannot get round a disabled button.
                If B_Voltar.IsEnabled Then B_Voltar_Click()
            Case Key.F2
                If B_Gravar.IsEnabled Then
                    ' Focus moves to the save button before calling Gravar, just as a mouse click
                    ' would do.
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If
            Case Key.F5
                If B_Novo.IsEnabled Then B_Novo_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub B_Novo_Click() Handles B_Novo.Click
        ' Starting a new row throws away the current one, so it asks for the same confirmation as
        ' leaving.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, _
                                                      "Existem alterações não gravadas. Deseja sair assim mesmo?", _
                                                      False) Then
            Exit Sub
        End If

        'Guarda dados para preservar informação do button PIN
        Guarda_Dados_Persistentes()

        ' Pinned values are copied out before Nova_Linha replaces the row, and the checker is
        ' paused while the row is swapped and then started again.
        _DChecker.Pausado = True
        _Controlador_ProdServ.Controlador_Promocional.Nova_Linha()
        _DChecker.Start()

        'Retorna dados dos button PIN para o usuário ficar mais rapido
        Retorna_Dados_Persistentes()

        'Seta o foco
        Busca_Filial.Focus()
    End Sub
#End Region

#Region " Rotinas Form "
    Private Sub UC_ProdServ_Promocional_Novo_Preco_Promocional_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method is kept per instance, so the checker starts only on
        ' the first Loaded, even if WPF raises Loaded again when the control is added back to the
        ' visual tree.
        Static _Form_Carregado As Boolean

        If _Form_Carregado Then Exit Sub

        _Form_Carregado = True

        _DChecker.Start()
    End Sub

    ' Variaveis para guardar o pin
    Dim _Aux_Filial As Integer = 0
    ''' <summary>
    ''' These hold the pinned values between "new" clicks; they keep their last stored value until a
    ''' pinned field is stored again.
    ''' </summary>
    Dim _Aux_Tabela_Preco As String = ""
    Dim _Aux_Data_Inicial As Nullable(Of Date) = Nothing
    Dim _Aux_Data_Final As Nullable(Of Date) = Nothing

    Private Sub Data_Final_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Data_Final.Data_Selecionada_Changed
        ' Choosing a final date clears any error and warning shown on Data_Inicial, but only when
        ' an error message is actually present there.
        If Not String.IsNullOrEmpty(Data_Inicial.Mensagem_Erro) Then
            Data_Inicial.Mensagem_Erro = ""
            Data_Inicial.Mensagem_Atencao = ""
        End If
    End Sub
#End Region

#Region "Funções Auxiliares"
    ''' <summary>
    ''' Copies only the fields whose labels are pinned; unpinned fields keep whatever was stored
    ''' before and are not restored anyway.
    ''' </summary>
    Private Sub Guarda_Dados_Persistentes()
        'Filial
        If Label_Filial.Pinado Then
            ' The branch is read from the row's Ordem_Filial, but it is put back through
            ' Detalhe_Filial.Valor_Salvar rather than written directly to the row.
            _Aux_Filial = _Controlador_ProdServ.Controlador_Promocional.Linha.Ordem_Filial
        End If

        'Tabela Preço
        If Label_Tabela.Pinado Then
            _Aux_Tabela_Preco = _Controlador_ProdServ.Controlador_Promocional.Linha.Ordem_Tabela_Preco
        End If

        'Data Inicial
        If Label_Data_Inicial.Pinado Then
            _Aux_Data_Inicial = _Controlador_ProdServ.Controlador_Promocional.Linha.Data_Inicial
        End If

        'Data Final
        If Label_Data_Final.Pinado Then
            _Aux_Data_Final = _Controlador_ProdServ.Controlador_Promocional.Linha.Data_Final
        End If

    End Sub

    ''' <summary>
    ''' Runs after Nova_Linha and writes the stored values into the new blank row. For example, with
    ''' only Label_Data_Inicial pinned, the new row gets the previous start date while the other
    ''' fields stay blank.
    ''' </summary>
    Private Sub Retorna_Dados_Persistentes()
        'Filial
        If Label_Filial.Pinado Then
            ' The branch goes back through the lookup helper instead of the row, unlike the three
            ' fields below.
            _Controlador_ProdServ.Controlador_Promocional.Detalhe_Filial.Valor_Salvar = _Aux_Filial
        End If

        'Tabela Preco
        If Label_Tabela.Pinado Then
            _Controlador_ProdServ.Controlador_Promocional.Linha.Ordem_Tabela_Preco = _Aux_Tabela_Preco
        End If

        'Data Inicial
        If Label_Data_Inicial.Pinado Then
            _Controlador_ProdServ.Controlador_Promocional.Linha.Data_Inicial = _Aux_Data_Inicial
        End If

        'Data Final
        If Label_Data_Final.Pinado Then
            _Controlador_ProdServ.Controlador_Promocional.Linha.Data_Final = _Aux_Data_Final
        End If
    End Sub
#End Region


End Class
