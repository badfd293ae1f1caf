' A WPF screen for bulk-changing product and service records (tax classes, NCM or markup) across
' the products matched by classification filters. The Alterar button or F2 checks permission and
' calls the controller's Selecionar_Produtos. The screen answers the controller's
' Selecionou_Produtos event, which carries a count, by logging it and asking for confirmation.
' Confirming calls Alterar_Produtos, then shows the number changed and logs it. One lazily created
' controller is the DataContext and is shared by every handler. Required-field validation errors
' are shown on the matching input controls.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Log.[Enum]
Imports S9_Ambiente.Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports S9_Funcoes.Seguranca
Imports S9_Funcoes
Imports JaltaRioControls


Public Class Tela_ProdServ_Alteracoes
    Inherits JaltaRioTela_Acoplavel

#Region "Declarações Gerais"

    ''' <summary>
    ''' Identifies this screen to the F1 help lookup and to the entries written by Grava_Log.
    ''' </summary>
    Public Property Tela_Enum As Tela_Origem_Logs = Tela_Origem_Logs.Tela_Prod_Serv_Alteracao

    ''' <summary>
    ''' Declared WithEvents so the Selecionou_Produtos handler below stays bound to whichever
    ''' controller instance the property creates.
    ''' </summary>
    Private WithEvents _Controlador As Classe_ProdServ_Alteracoes
    ''' <summary>
    ''' Each confirmation dialog is assigned here, so the WithEvents binding moves to the newest
    ''' dialog and its Dialogo_Concluido reaches the handler.
    ''' </summary>
    Private WithEvents _Dlg_Prosseguir As Dialogo

    Public ReadOnly Property Controlador As Classe_ProdServ_Alteracoes
        Get
            ' The controller is created on first access; the constructor reads this property, so
            ' DataContext and every handler use the same instance.
            If _Controlador Is Nothing Then
                _Controlador = New Classe_ProdServ_Alteracoes
            End If

            Return _Controlador
        End Get
    End Property

    Public Sub New()
        InitializeComponent()

        DataContext = Controlador
    End Sub
#End Region

#Region "Declarações Diversas/Funções Auxiliares"

    ''' <summary>
    ''' Each lookup handler opens a search with its own title, passes the field's current text and
    ''' the field itself, and passes the control that follows it in the chain Classe, Subclasse,
    ''' Grupo_Busca, Familia, Fabricante, NCM, Combo_Alteracao.
    ''' </summary>
    Private Sub Classe_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Classe.Clicou_Lupa
        Controlador.Detalhe_Classe.Selecionar(Tela_Raiz, Tela_em_Si, "Classes - Busca", Subclasse, Nothing, Classe.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(20, 20, 20, 20), Classe, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Subclasse_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Subclasse.Clicou_Lupa
        Controlador.Detalhe_Subclasse.Selecionar(Tela_Raiz, Tela_em_Si, "Subclasses - Busca", Grupo_Busca, Nothing, Subclasse.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(20, 20, 20, 20), Subclasse, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Grupo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Grupo_Busca.Clicou_Lupa
        Controlador.Detalhe_Grupo.Selecionar(Tela_Raiz, Tela_em_Si, "Grupos - Busca", Familia, Nothing, Grupo_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(20, 20, 20, 20), Grupo_Busca, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Familia_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Familia.Clicou_Lupa
        Controlador.Detalhe_Familia.Selecionar(Tela_Raiz, Tela_em_Si, "Famílias - Busca", Fabricante, Nothing, Familia.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(20, 20, 20, 20), Familia, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Fabricante_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Fabricante.Clicou_Lupa
        Controlador.Detalhe_Fabricante.Selecionar(Tela_Raiz, Tela_em_Si, "Fabricantes - Busca", NCM, Nothing, Fabricante.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(20, 20, 20, 20), Fabricante, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub NCM_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles NCM.Clicou_Lupa
        Controlador.Detalhe_NCM.Selecionar(Tela_Raiz, Tela_em_Si, "NCM - Busca", Combo_Alteracao, Nothing, NCM.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(20, 20, 20, 20), NCM, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Novo_NCM_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Novo_NCM.Clicou_Lupa
        ' Unlike the filter lookups, Novo_NCM passes itself where the others pass the next control
        ' in the chain.
        Controlador.Detalhe_Novo_NCM.Selecionar(Tela_Raiz, Tela_em_Si, "NCM - Busca", Novo_NCM, Nothing, Novo_NCM.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(20, 20, 20, 20), Novo_NCM, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Classe_Imposto_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Classe_Imposto_Saida.Clicou_Lupa
        Controlador.Detalhe_Classe_Imposto_Saida.Selecionar(Tela_Raiz, Tela_em_Si, "Classes de Impostos de Saída - Busca", Classe_Imposto_Entrada, Nothing, Classe_Imposto_Saida.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(20, 20, 20, 20), Classe_Imposto_Saida, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Classe_Imposto_Entrada_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Classe_Imposto_Entrada.Clicou_Lupa
        ' The entry tax class is the last field, so the button B_Alterar is passed where the other
        ' lookups pass the next field.
        Controlador.Detalhe_Classe_Imposto_Entrada.Selecionar(Tela_Raiz, Tela_em_Si, "Classes de Impostos de Entrada - Busca", B_Alterar, Nothing, Classe_Imposto_Entrada.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(20, 20, 20, 20), Classe_Imposto_Entrada, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub
#End Region

#Region "Controles"

    Private Sub Tela_ProdServ_Alteracoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2

                ' F2 acts like a click only while the button is enabled, so the keyboard cannot
                ' bypass a disabled state.
                If B_Alterar.IsEnabled Then
                    B_Alterar_Click()
                End If
            Case Key.Escape
                ' Escape closes the screen only while the control buttons are enabled.
                If Botoes_Controle_Tela.IsEnabled Then
                    Botoes_Controle_Tela.Fechar()
                End If
        End Select
    End Sub

    Private Sub Tela_ProdServ_Alteracoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local persists per instance across calls, so focus moves to Classe only on the
        ' first Loaded event even if the screen is loaded again.
        Static Verificou_Foco As Boolean = Nothing

        If Verificou_Foco Then Exit Sub

        Verificou_Foco = True

        Classe.Focus()
    End Sub

#Region "Alterar"

    Private Sub _Controlador_Selecionou_Produtos(Qtde As Long) Handles _Controlador.Selecionou_Produtos
        ' The search is logged only when the current branch has logging turned on.
        If Filial_Atual.Instancia.Gravar_Log Then
            Grava_Log("Buscou " & Qtde & " registro(s) ", Tipo_Log.Consulta)
        End If

        ' The Long count is used as a Boolean, so any nonzero value asks for confirmation. For
        ' example, 5 prompts "Será(ão) alterado(s) 5 registro(s)", while 0 shows the
        ' nothing-to-change notice.
        If Qtde Then
            ' "Não" is passed as the default button, so the bulk change needs an explicit "Sim".
            _Dlg_Prosseguir = New Dialogo(Tela_Raiz, Tela_em_Si, "Atenção", "Será(ão) alterado(s) " & Qtde & " registro(s). Deseja continuar?", {"Sim", "Não"},
                                                     {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio, Nothing, Classe, False, "", True, False)
        Else
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Não existem itens com o(s) filtro(s) informado(s) para serem alterados que ainda não estejam na configuração desejada.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Alterar, Nothing, "", TextAlignment.Center, False, True, False)
        End If
    End Sub

    Private Sub B_Alterar_Click() Handles B_Alterar.Click
        Dim Msg As String
        Dim Controle As Control = B_Alterar
        Msg = String.Empty

        B_Alterar.Focus()

        ' Without permission for Alterar_Dados the method returns before the controller is
        ' touched.
        If Not Consultar_Seguranca(Usuario_Atual.Instancia.Ordem, "Alterar_Dados", Tipo_Funcao.Alteracao, B_Alterar, "", True) Then Exit Sub

        Try
            Controlador.Selecionar_Produtos()

            ' On success the method leaves here, so the message dialog below is reached only after
            ' an exception.
            Exit Sub

        Catch ex As Campo_Obrigatorio_Branco
            Msg = ex.Message

            ' The field name chooses which control gets the error text and the focus; an unlisted
            ' name keeps B_Alterar as the target and marks no field.
            Select Case ex.Nome_Campo
                Case "Lucro (%)"
                    Controle = Perc_Lucro
                    Perc_Lucro.Mensagem_Erro = ex.Message
                Case "Classe de Imposto de Saída"
                    Controle = Classe_Imposto_Saida
                    Classe_Imposto_Saida.Mensagem_Erro = ex.Message
                Case "Classe de Imposto de Entrada"
                    Controle = Classe_Imposto_Entrada
                    Classe_Imposto_Entrada.Mensagem_Erro = ex.Message
                ' The combined "Classe de Imposto" error marks both tax-class fields but focuses
                ' the exit one.
                Case "Classe de Imposto"
                    Controle = Classe_Imposto_Saida
                    Classe_Imposto_Entrada.Mensagem_Erro = ex.Message
                    Classe_Imposto_Saida.Mensagem_Erro = ex.Message
                Case "NCM"
                    Controle = Novo_NCM
                    Novo_NCM.Mensagem_Erro = ex.Message
            End Select

        Catch ex As Exception
            Msg = ex.Message

        End Try

        Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", Msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)
    End Sub

    Private Sub _Dlg_Prosseguir_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dlg_Prosseguir.Dialogo_Concluido
        Dim Alteracoes As Integer
        Dim Campo_Alterado As String

        ' Only "Não" cancels; any other selected button goes on to apply the changes.
        If _Dlg_Prosseguir.Botao_Selecionado = "Não" Then Exit Sub

        Try
            ' The changed-record count returned here feeds the result dialog and both log entries.
            Alteracoes = Controlador.Alterar_Produtos()

            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Alterações", "Registro(s) alterado(s): " & Alteracoes, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Alterar, Nothing, "", TextAlignment.Center, False, True, False)

            If Filial_Atual.Instancia.Gravar_Log Then
                Grava_Log("Alterou " & Alteracoes & " registro(s) ", Tipo_Log.Alteracao)
            End If

            Campo_Alterado = ""

            ' Only one changed field is named, by precedence: tax class, then NCM, then markup. If
            ' no flag is set, the name is empty.
            If Controlador.Alterar_Classe_Imposto Then
                Campo_Alterado = "Classe de Impostos"
            ElseIf Controlador.Alterar_NCM Then
                Campo_Alterado = "NCM"
            ElseIf Controlador.Alterar_Lucro Then
                Campo_Alterado = "% Markup"
            End If

            Dim Msg As String = "Alterou filtro: " & Campo_Alterado & " - " & Alteracoes & " registro(s)"

            ' Unlike Grava_Log, this entry is written whether or not branch logging is on.
            Log.Escrever(Modulo.Cadastros, Telas.Tela_ProdServ_Alteracoes, Acao_INTERMEDIARIO.Alterou, Msg)

        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Alterar, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub
#End Region

#End Region

#Region "Funções da Tela"

    Private Sub B_Ajuda_Alterar_Dados_ProdServ_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Alterar_Dados_ProdServ.MouseUp
        ' The Static popup reference lets repeated clicks reuse an open help popup instead of
        ' stacking new ones; a new popup is made only when none exists or the last one is closed.
        Static Ajuda_Alterar_Dados_Prod_Serv As Ajuda_Alterar_Dados_ProdServ

        If Ajuda_Alterar_Dados_Prod_Serv Is Nothing OrElse Ajuda_Alterar_Dados_Prod_Serv.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Ajuda_Alterar_Dados_Prod_Serv = New Ajuda_Alterar_Dados_ProdServ()
            Ajuda_Alterar_Dados_Prod_Serv.Mostrar(Me, B_Ajuda_Alterar_Dados_ProdServ, Nothing)
        End If
    End Sub

    Private Sub Classe_Imposto_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Classe_Imposto_Saida.TextChanged, Classe_Imposto_Entrada.TextChanged
        ' Both errors are cleared on either field's change because the combined tax-class error
        ' marks both fields.
        Classe_Imposto_Entrada.Mensagem_Erro = String.Empty
        Classe_Imposto_Saida.Mensagem_Erro = String.Empty
    End Sub

#End Region

#Region "Grava Log"

    Public Sub Grava_Log(Descricao As String, Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log)

        ' Entries always go under the Cadastros module at information level, tagged with this
        ' screen and the current branch's Ordem.
        Gravar_Log(Modulo_Log.Cadastros, Tela_Enum, Tipo, Nivel_Log.Informacao, Descricao, 0, 0, "", Filial_Atual.Instancia.Ordem, 0, False)

    End Sub

#End Region

End Class
