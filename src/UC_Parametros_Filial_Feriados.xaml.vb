' Code-behind for the filial holidays panel, which turns button, key and mouse actions into calls
' on the parent screen's controller and its Controlador_Feriados. Every action reaches the
' controller, the dialogs and the log through Tela_Pai, so the parent screen must be set or be
' findable among this control's visual ancestors. Adding and editing both open
' UC_Parametros_Filial_Feriados_Novo and differ only in the constructor flag and in how the
' controller's current row is set. Removal is a two-step flow: a confirmation dialog first, then a
' completion handler that deletes, logs and saves.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRio_Funcoes.Arvore_Visual
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports S9_Funcoes.Modulo_Animacoes
Imports Janelas_Pesquisa

Public Class UC_Parametros_Filial_Feriados

#Region "Propriedades"
    ''' <summary>
    ''' Cached parent screen; it stays Nothing until it is assigned or found by the lookup in the
    ''' getter.
    ''' </summary>
    Private _Tela_Pai As Tela_Parametros_Filial
    Public Property Tela_Pai As Tela_Parametros_Filial
        Get
            ' On first read the parent is searched for among the visual ancestors and cached. If
            ' it is not found, it stays Nothing and the search runs again on the next read.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Localiza_Visual_Parent(Of Tela_Parametros_Filial)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
        Set(value As Tela_Parametros_Filial)
            _Tela_Pai = value
        End Set
    End Property
#End Region

#Region "Procedimentos"


    Private Sub B_Pesquisar_Feriados_Click() Handles B_Pesquisar_Feriados.Click
        ' Campo stays Nothing unless a handled error matches. Only a non-Nothing Campo leads to
        ' the error dialog.
        Dim Campo As Object = Nothing
        Dim Mensagem As String = ""

        Try

            Tela_Pai.Controlador.Pesquisar_Feriados()

        Catch ex As Excecoes.Validacao.Campo_Incorreto
            ' Only the listed field names are mapped to a control. A validation error for any
            ' other field leaves Campo Nothing, so no dialog is shown.
            If ex.Nome_Campo = "Mês" Then
                Campo = Mes_Feriado
                ' Mes_Feriado and Ano_Feriado also get the message in Mensagem_Erro, which is
                ' shown on the field itself. The Filial case and the generic case point the dialog
                ' at this whole panel instead.
                Mes_Feriado.Mensagem_Erro = ex.Message
                Mensagem = ex.Message
            End If
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            If ex.Nome_Campo = "Filial" Then
                Campo = Me
                Mensagem = ex.Message
            End If
        Catch ex As Excecoes.Validacao.Valor_Fora_Limites
            If ex.Campo = "Ano" Then
                Campo = Ano_Feriado
                Ano_Feriado.Mensagem_Erro = ex.Message
                Mensagem = ex.Message
            End If
        Catch ex As Exception
            Campo = Me
            Mensagem = ex.Message
        End Try

        If Not Campo Is Nothing Then
            Dim dg As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Não foi possivel pesquisar", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Campo, False, "", True, False)
        End If

    End Sub

    Private Sub B_Adicionar_Feriado_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Feriado.Click

        ' True tells the editor it is a new holiday. The editing path passes False.
        Dim UC As New UC_Parametros_Filial_Feriados_Novo(True)
        UC.Tela_Pai = Tela_Pai

        Exibir_Tela(UC, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        ' A new holiday row is created in the controller, keyed by the Ordem of the parent
        ' controller's current Linha, after the editor has been displayed.
        Tela_Pai.Controlador.Controlador_Feriados.Nova_Linha(Tela_Pai.Controlador.Linha.Ordem)

    End Sub

    Private Sub B_Editar_Feriado_Click() Handles B_Editar_Feriado.Click

        ' Editing needs exactly one selected holiday. Zero or several selections show a warning
        ' tied to the edit button and stop here.
        If Not Lista_Feriados.SelectedItems.Count > 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Selecione um feriado para editar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, B_Editar_Feriado, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        If Lista_Feriados.SelectedItems.Count > 1 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Selecione apenas um feriado para editar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, B_Editar_Feriado, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' Acha1 is asked to locate the holiday by its Ordem. The editor opens only when it returns
        ' True, so a holiday it cannot find is silently skipped.
        If Tela_Pai.Controlador.Controlador_Feriados.Acha1(DirectCast(Lista_Feriados.SelectedItem, Feriados).Ordem) = True Then

            Dim UC As New UC_Parametros_Filial_Feriados_Novo(False)
            UC.Tela_Pai = Tela_Pai
            Exibir_Tela(UC, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        End If

    End Sub


    Private Sub B_Apagar_Feriado_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Feriado.Click

        If Not Lista_Feriados.SelectedItems.Count > 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Selecione ao menos um feriado para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, B_Apagar_Feriado, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim dg As New Dialogo(
                    Tela_Pai.Tela_Raiz,
                    Tela_Pai.Tela_Em_Si,
                    "Remover",
                    "Deseja realmente remover do banco de dados o(s) feriado(s) selecionado(s)?",
                    {"Sim", "Não"},
                    {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                    False,
                    "Não",
                    Tamanhos_Dialogo_Modal.Media,
                    Nothing,
                    B_Apagar_Feriado,
                    False,
                    "",
                    True,
                    False)

        ' The deletion itself runs in the completion handler, after the user answers the
        ' confirmation.
        AddHandler dg.Dialogo_Concluido, AddressOf Dialogo_Remover_Concluido
    End Sub
    Private Sub Dialogo_Remover_Concluido(dg As Dialogo, ev As Dialogo_Concluido_EventArgs)

        ' Only the answer "Não" cancels. Any other result goes on to delete.
        If dg.Botao_Selecionado = "Não" Then
            Exit Sub
        End If

        Dim Feria As Feriados

        ' The loop walks from the last selected index down to 0. If removing an item from Lista
        ' also drops it from SelectedItems, the indexes still to be visited stay valid.
        For i = (Lista_Feriados.SelectedItems.Count - 1) To 0 Step -1
            Feria = Lista_Feriados.SelectedItems(i)
            Tela_Pai.Controlador.Controlador_Feriados.Lista.Remove(Feria)
            Tela_Pai.Grava_Log("Removeu um feriado. Data: " & Feria.Data_Feriado & " - Descrição: " & Feria.Descricao, Tipo_Log.Remocao)

        Next

        ' All removals are written in a single save after the loop.
        Tela_Pai.Controlador.Controlador_Feriados.Gravar_Lista()

        ' Once the list is empty there is nothing left to select, so focus returns to the add
        ' button.
        If Tela_Pai.Controlador.Controlador_Feriados.Lista.Count = 0 Then
            dg.Retorno_Foco = B_Adicionar_Feriado
        End If

    End Sub

    Private Sub Lista_Feriados_KeyUp(sender As Object, e As KeyEventArgs) Handles Lista_Feriados.KeyUp
        If e.Key = Key.Enter Then
            B_Editar_Feriado_Click()
        End If
    End Sub

    Private Sub Lista_Feriados_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Lista_Feriados.MouseDoubleClick
        ' A double-click outside a list item is ignored.
        If Funcoes.Verifica_Se_Clicou_ListBoxItem(e) = False Then Exit Sub
        B_Editar_Feriado_Click()
    End Sub

    ''' <summary>
    ''' When a TextBox inside a row gets focus, that row becomes the selected item, so edit and
    ''' remove act on the row being typed in. OriginalSource must be a TextBox for the DirectCast to
    ''' succeed.
    ''' </summary>
    Private Sub TextBox_GotFocus_1(sender As Object, e As RoutedEventArgs)

        Dim Item = Localiza_Visual_Parent(Of JaltaRioListBoxItem)(DirectCast(e.OriginalSource, TextBox), Nothing)
        If Item Is Nothing Then Exit Sub

        Lista_Feriados.SelectedItem = Item.DataContext

    End Sub

    Private Sub Ano_Feriado_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Ano_Feriado.PreviewTextInput
        ' When the integer check returns an empty string, the input is marked handled and never
        ' reaches the year box.
        If Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Kept in a field so a click while the popup is open does nothing. A new popup is created only
    ''' when there is none yet or the last one is closed.
    ''' </summary>
    Private Ajuda_Feriados As Ajuda_Feriados_Filial
    Private Sub B_Buscar_Feriados_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Buscar_Feriados.MouseUp
        If Ajuda_Feriados Is Nothing OrElse Ajuda_Feriados.Situacao = JaltaRioPopup_Situacao.Fechada Then
            Ajuda_Feriados = New Ajuda_Feriados_Filial
            Ajuda_Feriados.Mostrar(Me, B_Buscar_Feriados, Nothing)
        End If
    End Sub

#End Region

End Class
