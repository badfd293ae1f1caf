' Lists service-order types and situations and passes each add, edit and remove action from its
' buttons and grids to the type and situation controllers reached through Tela_Pai. Adding and
' editing set a title on the controller, prepare its current row, and then open the editing screen
' through Tela_Pai. Removal checks the selection, asks for confirmation in a Dialogo, and removes
' the items only in the Dialogo_Concluido handler, where exceptions become messages. Tela_Pai must
' be assigned before any handler runs, because every handler uses it to reach the controllers, the
' root screen and the insertion methods.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Excecao
Public Class UC_Movimento_Ordem_Servico_Configuracoes_Gerais_Listas
    ''' <summary>
    ''' Set by the owning screen, which supplies Controlador, Tela_Raiz, Tela_Em_Si and the
    ''' Insere_Tela_* methods; while it is Nothing, the first click raises NullReferenceException.
    ''' </summary>
    Public Property Tela_Pai As Tela_Movimento_Ordem_Servico_Configuracoes_Gerais
    ''' <summary>
    ''' The title is set and Nova_Linha is called before the situation screen is inserted, so the
    ''' screen opens on a fresh row; Nova_Linha runs again after Insere_Tela_Situacao returns.
    ''' </summary>
    Private Sub B_Adicionar_Situacao_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Situacao.Click
        Me.Tela_Pai.Controlador.Controlador_Situacoes.Configura_Titulo_Situacao("Adicionar Situação")
        Me.Tela_Pai.Controlador.Controlador_Situacoes.Nova_Linha()
        Me.Tela_Pai.Insere_Tela_Situacao()
        Me.Tela_Pai.Controlador.Controlador_Situacoes.Nova_Linha()
    End Sub
    ''' <summary>
    ''' Same order as the situation add: title, Nova_Linha, insert the type screen, then Nova_Linha
    ''' again.
    ''' </summary>
    Private Sub B_Adicionar_Tipo_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Tipo.Click
        Me.Tela_Pai.Controlador.Controlador_Tipos.Configura_Titulo_Tipo("Adicionar Tipo")
        Me.Tela_Pai.Controlador.Controlador_Tipos.Nova_Linha()
        Me.Tela_Pai.Insere_Tela_Tipo()
        Me.Tela_Pai.Controlador.Controlador_Tipos.Nova_Linha()
    End Sub
    ''' <summary>
    ''' Takes no parameters so the grid's double-click handler can call it directly; VB's relaxed
    ''' delegates let it still handle Click.
    ''' </summary>
    Private Sub B_Editar_Tipo_Click() Handles B_Editar_Tipo.Click
        ' Editing needs exactly one selection: Nothing means no row is selected, and the next
        ' check rejects two or more.
        If Me.DataGrid_Tipos_OS.SelectedItem Is Nothing Then
            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Editar", "Selecione um tipo para editar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Editar_Tipo, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If
        If Me.DataGrid_Tipos_OS.SelectedItems.Count > 1 Then
            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Editar", "Selecione apenas um tipo para editar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Editar_Tipo, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If
        ' DirectCast throws InvalidCastException if the grid holds anything other than
        ' Configuracoes_Ordem_Servico_Tipos.
        Dim Tipo_selecionado = DirectCast(Me.DataGrid_Tipos_OS.SelectedItem, Configuracoes_Ordem_Servico_Tipos)
        ' The controller's record is found by its Ordem value, not by object reference, so the
        ' edit screen works on whichever controller item shares that Ordem.
        Me.Tela_Pai.Controlador.Controlador_Tipos.Acha1(Function(f) f.Ordem = Tipo_selecionado.Ordem, Nothing, True)
        Me.Tela_Pai.Controlador.Controlador_Tipos.Configura_Titulo_Tipo("Editar Tipo")
        Me.Tela_Pai.Insere_Tela_Tipo()
    End Sub
    ''' <summary>
    ''' Mirrors the type edit on the situations grid and controller: one selection, lookup by Ordem,
    ''' then insert the situation screen.
    ''' </summary>
    Private Sub B_Editar_Situacao_Click() Handles B_Editar_Situacao.Click
        If Me.DataGrid_Situacoes_OS.SelectedItem Is Nothing Then
            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Editar", "Selecione uma situação para editar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Editar_Situacao, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If
        If Me.DataGrid_Situacoes_OS.SelectedItems.Count > 1 Then
            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Editar", "Selecione apenas uma situação para editar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Editar_Situacao, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If
        Dim Situacao_Selecionada = DirectCast(Me.DataGrid_Situacoes_OS.SelectedItem, Configuracoes_Ordem_Servico_Situacoes)
        Me.Tela_Pai.Controlador.Controlador_Situacoes.Acha1(Function(f) f.Ordem = Situacao_Selecionada.Ordem, Nothing, True)
        Me.Tela_Pai.Controlador.Controlador_Situacoes.Configura_Titulo_Situacao("Editar Situação")
        Me.Tela_Pai.Insere_Tela_Situacao()
    End Sub
    Private Sub B_Remover_Tipo_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover_Tipo.Click
        If Me.DataGrid_Tipos_OS.SelectedItem Is Nothing Then
            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Remover", "Selecione um tipo para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Remover_Tipo, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If
        ' At least one type must survive. With 3 types, selecting 3 is blocked here and selecting
        ' 2 goes on to confirmation; a list of one is always blocked.
        If Me.Tela_Pai.Controlador.Controlador_Tipos.Lista.Count = 1 OrElse Me.DataGrid_Tipos_OS.SelectedItems.Count = Me.Tela_Pai.Controlador.Controlador_Tipos.Lista.Count Then
            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Atenção", "O último Tipo não pode ser removido.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Remover_Tipo, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If
        ' The confirmation shows Sim and Não, and nothing is removed here; removal waits until the
        ' dialog finishes.
        Dim Dialogo_Remover As Dialogo = New Dialogo(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover o(s) tipo(s) selecionado(s)?", New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Remover_Tipo, False, "", True, False)
        ' The handler is attached right after construction; Ao_Concluir_Dialogo_Remover_Tipo reads
        ' the chosen button from the dialog it receives.
        AddHandler Dialogo_Remover.Dialogo_Concluido, AddressOf Me.Ao_Concluir_Dialogo_Remover_Tipo
    End Sub
    Private Sub B_Remover_Situacao_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover_Situacao.Click
        If Me.DataGrid_Situacoes_OS.SelectedItem Is Nothing Then
            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos uma situação para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Remover_Situacao, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If
        ' Same survival rule as for types: blocked when one situation exists or when every
        ' situation is selected.
        If Me.Tela_Pai.Controlador.Controlador_Situacoes.Lista.Count = 1 OrElse Me.Tela_Pai.Controlador.Controlador_Situacoes.Lista.Count = Me.DataGrid_Situacoes_OS.SelectedItems.Count Then
            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Atenção", "A última Situação não pode ser removida.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Remover_Situacao, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If
        Dim Dialogo_Remover As Dialogo = New Dialogo(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover a(s) situação(ões) selecionada(s)?", New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Remover_Situacao, False, "", True, False)
        AddHandler Dialogo_Remover.Dialogo_Concluido, AddressOf Me.Ao_Concluir_Dialogo_Remover_Situacao
    End Sub
    ''' <summary>
    ''' Edits only when Funcoes.Verifica_Se_Clicou_ListBoxItem returns True for this click; the edit
    ''' then applies the same selection checks as the button.
    ''' </summary>
    Private Sub DataGrid_Tipos_OS_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles DataGrid_Tipos_OS.MouseDoubleClick
        If Funcoes.Verifica_Se_Clicou_ListBoxItem(e) Then
            Me.B_Editar_Tipo_Click()
        End If
    End Sub
    Private Sub DataGrid_Situacoes_OS_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles DataGrid_Situacoes_OS.MouseDoubleClick
        If Funcoes.Verifica_Se_Clicou_ListBoxItem(e) Then
            Me.B_Editar_Situacao_Click()
        End If
    End Sub
    ''' <summary>
    ''' The choice is compared by caption, so any result other than "Não" goes ahead with the
    ''' removal.
    ''' </summary>
    Private Sub Ao_Concluir_Dialogo_Remover_Tipo(d As Dialogo, args As Dialogo_Concluido_EventArgs)
        If d.Botao_Selecionado = "Não" Then Exit Sub
        ' The selection is copied into a new list before Remover_Lista runs, so the controller
        ' gets a fixed list that does not change when the grid's items or selection change during
        ' removal.
        Dim Tipos_Remover_Lista As List(Of Configuracoes_Ordem_Servico_Tipos) = New List(Of Configuracoes_Ordem_Servico_Tipos)(From P As Configuracoes_Ordem_Servico_Tipos In Me.DataGrid_Tipos_OS.SelectedItems)
        Try
            Me.Tela_Pai.Controlador.Controlador_Tipos.Remover_Lista(Tipos_Remover_Lista)
        Catch ex As Excecoes.Validacao.Campo_Incorreto
            ' A Campo_Incorreto with Nome_Campo "Tipo Utilizado" is shown as an in-use message,
            ' worded in the singular when exactly one row is selected; any other field shows the
            ' exception's own message.
            If ex.Nome_Campo = "Tipo Utilizado" Then
                Dim Texto As String = "Alguns tipos selecionados não puderam ser removidos pois estão em uso por uma O.S."
                If Me.DataGrid_Tipos_OS.SelectedItems.Count = 1 Then Texto = "O tipo selecionado não pode ser removido, pois está em uso por uma O.S."
                Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Remover", Texto, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Remover_Tipo, Nothing, "", TextAlignment.Center, False, True, False)
            Else
                Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Remover", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Remover_Tipo, Nothing, "", TextAlignment.Center, False, True, False)
            End If
        Catch ex As Exception
            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Remover", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Remover_Tipo, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
        ' Runs whether or not removal failed. When one type is left, the remove guard would refuse
        ' any further removal, so focus goes back to the add button.
        If Me.Tela_Pai.Controlador.Controlador_Tipos.Lista.Count = 1 Then
            d.Retorno_Foco = Me.B_Adicionar_Tipo
        End If
    End Sub
    Private Sub Ao_Concluir_Dialogo_Remover_Situacao(d As Dialogo, args As Dialogo_Concluido_EventArgs)
        If d.Botao_Selecionado = "Não" Then Exit Sub
        ' Copies the selected situations into a fixed list before removal, as the type handler
        ' does.
        Dim Situacoes_Remover_Lista As List(Of Configuracoes_Ordem_Servico_Situacoes) = New List(Of Configuracoes_Ordem_Servico_Situacoes)(From P As Configuracoes_Ordem_Servico_Situacoes In Me.DataGrid_Situacoes_OS.SelectedItems)
        Try
            Me.Tela_Pai.Controlador.Controlador_Situacoes.Remover_Lista(Situacoes_Remover_Lista)
        Catch ex As Excecoes.Validacao.Campo_Incorreto
            ' "Situacao Utilizada" marks situations in use by an O.S.; these message dialogs pass
            ' Nothing where the type handler passes B_Remover_Tipo.
            If ex.Nome_Campo = "Situacao Utilizada" Then
                Dim Texto As String = "Algumas situações selecionadas não puderam ser removidas pois estão em uso por uma O.S."
                If Me.DataGrid_Situacoes_OS.SelectedItems.Count = 1 Then Texto = "A situação selecionada não pode ser removida, pois está em uso por uma O.S."
                Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Remover", Texto, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            Else
                Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Remover", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            End If
        Catch ex As Exception
            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Remover", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
        ' With one situation left, focus goes to B_Adicionar_Situacao, because the remove guard
        ' now blocks every removal.
        If Me.Tela_Pai.Controlador.Controlador_Situacoes.Lista.Count = 1 Then
            d.Retorno_Foco = Me.B_Adicionar_Situacao
        End If
    End Sub
End Class
