' A WPF user control lists the fractioned variants of the product open in the enclosing product
' screen and lets the user add, edit or remove them, with at most three entries. It finds that
' screen by walking up the visual tree and caching it. All data changes go through that screen's
' fractioning controller. Adding and editing both position the controller on a row, a new one or
' the selected one, and then animate in a separate editor that is given only the parent screen.
' Removal takes two steps: a confirmation dialog, then a completion handler that deletes the rows,
' moves focus and writes the logs.
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Recursos
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Utilitarios_Dados
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Interop
Imports JaltaRio_Funcoes

Partial Public Class ProductFractionView
    Sub New()

        'Instancia controles comiciados na tela Xaml
        InitializeComponent()

    End Sub

    Dim m_Tela_Pai As Tela_ProdServ
    Public ReadOnly Property Tela_Pai As Tela_ProdServ
        Get

            ' The lookup is lazy. If the control is not yet in a visual tree and the search finds
            ' nothing, the field stays Nothing and the next read searches again.
            If m_Tela_Pai Is Nothing Then m_Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_ProdServ)(Me, Nothing)

            Return m_Tela_Pai

        End Get
    End Property

#Region "Ajuda"

    Dim mvar_Ajuda As Ajuda_Fracionamento_Produto

    Private Sub B_Ajuda_Fracionamento_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Fracionamento.MouseUp

        ' A popup is created only when none exists or the previous one has reached the
        ' Descarregada state, so repeated clicks while it is open do not stack popups.
        If mvar_Ajuda Is Nothing OrElse mvar_Ajuda.Situacao = JaltaRioPopup_Situacao.Descarregada Then

            mvar_Ajuda = New Ajuda_Fracionamento_Produto

            mvar_Ajuda.Mostrar(CType(Me, UserControl), B_Ajuda_Fracionamento, Nothing)

        End If

    End Sub


#End Region

#Region "Adicionar Novo Produto Fracionado"


    Private Sub Button_Adiciona_Fracionado_Click(sender As Object, e As RoutedEventArgs) Handles Button_Adiciona_Fracionado.Click

        ' With three rows already present the warning is shown and nothing is added. With two rows
        ' the third is still allowed.
        If Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Lista.Count >= 3 Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "A quantidade máxima de produtos fracionados já foi adicionada.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media_Pequeno, Nothing,
                   Button_Remove_Fracionado, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub

        End If

        Tela_Pai.DChecker.Forcar_Carregar(True)

        Dim Tela_Novo = New UC_ProdServ_Fracionamento_Novo

        Tela_Novo.Tela_Pai = Tela_Pai

        ' The controller gets its new row, keyed to the parent product's Ordem, before the editor
        ' is shown. The editor receives Tela_Pai and no row.
        Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Nova_Linha(Tela_Pai.Controlador_Produtos.Linha.Ordem)

        Modulo_Animacoes.Exibir_Tela(CType(Tela_Novo, FrameworkElement), Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

#End Region

#Region "Remover Produtos Fracionados"

    Private Sub Button_Remove_Fracionado_Click(sender As Object, e As RoutedEventArgs) Handles Button_Remove_Fracionado.Click

        ' SelectedIndex is -1 when nothing is selected, so an empty selection stops here before
        ' any confirmation is asked.
        If ListBox_Fracionados.SelectedIndex < 0 Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Selecione ao menos um produto fracionado para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media_Pequeno, Nothing,
                   Button_Remove_Fracionado, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Tela_Pai.DChecker.Forcar_Carregar(True)

        Dim Dg As Dialogo

        Dg = New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Deseja realmente remover o(s) produtos(s) fracionado(s) selecionado(s)?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                         False, "Não", Tamanhos_Dialogo_Modal.Media_Pequeno, Nothing,
                         Button_Remove_Fracionado, False, "", True, False)

        ' The constructor does not block. Rows are removed only later, in Confirma_Remocao, when
        ' the dialog raises its completion event.
        AddHandler Dg.Dialogo_Concluido, AddressOf Confirma_Remocao

    End Sub

    Private Sub Confirma_Remocao(dlg As Dialogo, e As Dialogo_Concluido_EventArgs)

        ' Any answer other than "Não" goes ahead, which with this dialog's two buttons means
        ' "Sim".
        If dlg.Botao_Selecionado = "Não" Then Exit Sub

        ' The selection is copied into its own list first, so the loop does not enumerate
        ' SelectedItems while rows are removed from the list the ListBox may be showing.
        Dim Lista_Fracionamento = New List(Of View_Prod_Serv_Fracionamento)(ListBox_Fracionados.SelectedItems.Cast(Of View_Prod_Serv_Fracionamento)())

        For Each Linha In Lista_Fracionamento

            Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Lista.Remove(Linha)

        Next

        ' Focus goes to Remove while rows remain, and otherwise to Add because nothing is left to
        ' remove.
        If Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Lista_Tem_Registros Then

            Button_Remove_Fracionado.Focus()

        Else

            Button_Adiciona_Fracionado.Focus()

        End If

        Dim msg_Log As String = "Apagou " & Lista_Fracionamento.Count & " tipo(s) de fracionamento do produto Código:" & Tela_Pai.Controlador_Produtos.Linha.Codigo &
            " Nome:" & Tela_Pai.Controlador_Produtos.Linha.Nome

        Util.Log.Log.Escrever(Util.Log.Enum.Modulo.Produtos_Servicos, Util.Log.Enum.Telas.Tela_Produtos_Servicos,
                                Util.Log.Enum.Acao_BASICO.Apagar, msg_Log)

        ' The detailed log is written only when the current branch enables it. It runs in addition
        ' to the basic log above.
        If Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado Then

            Dim Lista_Codigos As List(Of String) = (From p As View_Prod_Serv_Fracionamento In Lista_Fracionamento
                                                    Select p.Codigo_Prod_Serv_Fracionado).ToList

            Dim Log_Adicionais = "Removeu " & Lista_Fracionamento.Count & " produtos fracionados. Codigos: ["
            ' Each code is appended with a trailing comma, and the last comma is then trimmed. For
            ' example, codes 10 and 12 yield "Removeu 2 produtos fracionados. Codigos: [10,12]".
            Lista_Codigos.ForEach(Sub(F) Log_Adicionais &= F & ",")

            Log_Adicionais = Log_Adicionais.Remove(Log_Adicionais.Length - 1)

            Log_Adicionais &= "]"

            Tela_Pai.Grava_Log(Log_Adicionais, Funcoes_Util_Dados.Tipo_Log.Apagar)

        End If

    End Sub

#End Region

#Region "Editar Novo Fracionamento"

    Private Sub Button_Edita_Fracionado_Click() Handles Button_Edita_Fracionado.Click

        ' Editing requires exactly one selected row. Zero or several selected rows each get their
        ' own warning.
        If ListBox_Fracionados.SelectedItems.Count = 0 Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Selecione um produto fracionado para editar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media_Pequeno, Nothing,
                   Button_Edita_Fracionado, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub

        ElseIf ListBox_Fracionados.SelectedItems.Count > 1 Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Selecione apenas um produto fracionado para editar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media_Pequeno, Nothing,
                   Button_Edita_Fracionado, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub

        End If

        Tela_Pai.DChecker.Forcar_Carregar(True)

        Dim Tela_Nova = New UC_ProdServ_Fracionamento_Novo

        Tela_Nova.Tela_Pai = Tela_Pai

        Dim linha As View_Prod_Serv_Fracionamento = ListBox_Fracionados.SelectedItem
        ' The controller is positioned on the row whose Ordem matches the selected item before the
        ' editor opens, the same order of steps the add path uses with Nova_Linha.
        Tela_Pai.Controlador_Produtos.Controlador_Fracionamento.Acha1(linha.Ordem)

        Modulo_Animacoes.Exibir_Tela(CType(Tela_Nova, FrameworkElement), Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Private Sub ListBox_Fracionados_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles ListBox_Fracionados.MouseDoubleClick

        ' Double-clicks that the helper reports as not on a list item are ignored. Otherwise the
        ' edit handler runs with all its selection checks.
        If Not Funcoes.Verifica_Se_Clicou_ListBoxItem(e) Then Exit Sub

        Button_Edita_Fracionado_Click()

    End Sub

#End Region


End Class
