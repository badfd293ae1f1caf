Imports S9_Classes
Imports S9_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Funcoes

''' <summary>
''' History grid of bank entries. Picking a row loads that entry into the parent screen's controller
''' for editing.
''' </summary>
Public Class UC_Lancamentos_Bancarios_Historico

#Region " Propriedades "

    Public ReadOnly Property Tela_Pai As ParentScreen
        Get
            ' The static value is kept per instance. The tree search repeats on every read until
            ' it finds a parent.
            Static Porp_Parent_Cache As ParentScreen
            If Porp_Parent_Cache Is Nothing Then
                Porp_Parent_Cache = Arvore_Visual.Localiza_Visual_Parent(Of ParentScreen)(Me, Nothing)
                Return Porp_Parent_Cache
            Else
                Return Porp_Parent_Cache
            End If
        End Get
    End Property

#End Region

#Region " Eventos "

    ''' <summary>
    ''' This runs before the selection changes, so setting e.Cancelar keeps the current row selected
    ''' when the user refuses to drop unsaved edits.
    ''' </summary>
    Private Sub DataGrid_Historico_PreviewSelecionChanged(sender As Object, e As JaltaRioControls.PreviewSelectionChangedEventArgs) Handles DataGrid_Historico.PreviewSelecionChanged
        If Tela_Pai Is Nothing Then Exit Sub
        If e.Nova_Selecao IsNot Nothing Then
            Dim Novo_Item As View_Financeiro_Contas_Bancarias_Lancamentos = DirectCast(e.Nova_Selecao, View_Financeiro_Contas_Bancarias_Lancamentos)

            If Tela_Pai.Controlador.Linha IsNot Nothing AndAlso Tela_Pai.Controlador.Linha.Ordem = Novo_Item.Ordem Then Exit Sub    'Clicou na linha q ja ta posicionada

            If Tela_Pai.DChecker.Confirma_Cancelar_Alteracoes(Tela_Pai.B_Gravar, "As alterações não foram gravadas. Deseja carregar outro lançamento mesmo assim?", False) = False Then
                e.Cancelar = True
                Exit Sub
            End If
            Tela_Pai.Controlador.Edita_Item_Lista(Novo_Item.Ordem)

        End If
        ' Dirty tracking restarts so the entry just loaded counts as unchanged. This also runs
        ' when the new selection is empty.
        Tela_Pai.DChecker.Start()
    End Sub

    Private Sub B_Ajuda_Ultimos_Lancamentos_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Ultimos_Lancamentos.MouseUp
        Static TELAO As Ajuda_Ultimos_Lancamentos_Bancarios
        ' At most one help popup is open at a time. A new one is built only when none exists or
        ' the last one was hidden.
        If TELAO Is Nothing OrElse TELAO.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Oculto Then
            TELAO = New Ajuda_Ultimos_Lancamentos_Bancarios
            TELAO.Mostrar(Me, B_Ajuda_Ultimos_Lancamentos, Nothing)
        End If
    End Sub

#End Region

End Class
