' Lets the user choose which branches (Filiais) an operation is allowed for, working entirely
' through the parent screen held in Tela_Pai and its Controlador. Checking Filiais_Permitidas
' fades the branch grid in, and unchecking fades it out, with Terminou_Esconder hiding it once the
' fade ends. The add button opens a branch search whose selection event sends the chosen branches
' to the controller, shows any message it returns, and raises a change notice on "Lista_Ordenada".
' The delete button asks for confirmation and then removes each selected row through the
' controller. Tela_Pai must be set before any button is used, because every handler dereferences
' it.
Imports System.Windows
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados
Imports S9_Funcoes.Funcoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes
Imports S9_Recursos
Imports S9_Utilitarios_Dados
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports JaltaRio_Funcoes.Opacidade
Imports System.Windows.Media.Animation
Imports System.Data.Entity



Public Class UC_Operacoes_Filiais

#Region "Objeto de Busca"

    ''' <summary>
    ''' Declared WithEvents so that _Busca_Filial_Selecionou_Entidade handles this search's
    ''' Selecionou_Entidade event; each click on the add button replaces the instance, so only the
    ''' newest search raises the handled event.
    ''' </summary>
    Private WithEvents _Busca_Filial As Tela_Busca_Basicos(Of Filiais, Filiais)

#End Region

#Region "Variaveis Globais"

    Public Property Tela_Pai As Tela_Operacoes

#End Region

#Region "Funcoes Basicas"

    Private Sub UC_Operacoes_Filiais_Loaded(sender As Object, e As RoutedEventArgs) _
    Handles Me.Loaded
        ' A Static local in an instance method keeps its value per control instance, so focus is
        ' set only on the first Loaded even though Loaded fires again whenever the control
        ' re-enters the visual tree.
        Static Carregado As Boolean = False 'Faz esta parte ser executada apenas uma vez
        If Carregado = True Then Return
        Carregado = True

        Me.Filiais_Permitidas.Focus()
    End Sub

    Private Sub Filiais_Permitidas_Checked(sender As Object, e As RoutedEventArgs) _
    Handles Filiais_Permitidas.Checked
        ' The grid is made visible before the fade from 0 to 1 starts, otherwise the animation
        ' would run on an element that is not shown.
        Me.Grid_Filiais.Visibility = Windows.Visibility.Visible
        Animar_Opacidade(Me.Grid_Filiais, 0, 1, 150, 0, Nothing, True)
    End Sub

    Private Sub Filiais_Permitidas_Unchecked(sender As Object, e As RoutedEventArgs) _
    Handles Filiais_Permitidas.Unchecked
        ' Visibility is left unchanged here and is only set to Hidden in Terminou_Esconder after
        ' the 150 ms fade, so the grid stays on screen while it fades out.
        Animar_Opacidade(Me.Grid_Filiais, 1, 0, 150, 0, AddressOf Terminou_Esconder, True)
    End Sub

    Private Sub B_Adicionar_Filial_Click(sender As Object, e As RoutedEventArgs) _
    Handles B_Adicionar_Filial.Click
        Me.Tela_Pai.DChecker.Forcar_Carregar(True)
        ' The filter Function(F) F.Codigo > 0 keeps only branches with a positive code, so a
        ' record with Codigo 0 never appears in the results.
        Me._Busca_Filial = New Tela_Busca_Basicos(Of Filiais, Filiais)(Me.Tela_Pai.Tela_Raiz,
                                                                       Me.Tela_Pai.Tela_Em_Si,
                                                                       "Filiais - Busca",
                                                                       Me.B_Adicionar_Filial,
                                                                       Nothing,
                                                                       String.Empty,
                                                                       Nothing,
                                                                       Function(F As Filiais) F.Codigo > 0,
                                                                       Nothing,
                                                                       "Nome",
                                                                       Nothing,
                                                                       Nothing,
                                                                       New Thickness(0),
                                                                       Me.B_Adicionar_Filial,
                                                                       True, False,
                                                                       Nothing,
                                                                       Nothing,
                                                                       Estilo_Borda_Fundo_Modulos.Busca,
                                                                       0,
                                                                       True, True, True,
                                                                       "",
                                                                       Nothing,
                                                                       S9DbContext.Modelo_Base.Principal,
                                                                       Nothing)
    End Sub

    Private Sub _Busca_Filial_Selecionou_Entidade(Entidades_Selecionada As List(Of Filiais)) _
    Handles _Busca_Filial.Selecionou_Entidade

        Dim Msg_Informacao As String = ""
        ' The controller returns a string, and any non-blank text is treated as a message for the
        ' user.
        Msg_Informacao = Me.Tela_Pai.Controlador.Insere_Operacoes_Filiais(Entidades_Selecionada)

        ' Trim makes a whitespace-only result count as empty, so no dialog is shown for it.
        If Msg_Informacao.Trim.Length > 0 Then
            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz,
                           Me.Tela_Pai.Tela_Em_Si,
                           "Atenção",
                           Msg_Informacao,
                           Nothing,
                           Nothing,
                           False,
                           "",
                           Tamanhos_Dialogo_Modal.Medio,
                           Nothing,
                           Me.B_Adicionar_Filial,
                           Nothing,
                           "",
                           TextAlignment.Center,
                           False, True, False)
        End If

        ' The notice is raised whether or not a message was shown, so the bound list refreshes
        ' even when only part of the selection was inserted.
        Me.Tela_Pai.Controlador.Controlador_Operacoes_Filiais.Envia_Propriedade_Alterada("Lista_Ordenada")
    End Sub

    Private Sub B_Apagar_Filial_Click(sender As Object, e As RoutedEventArgs) _
    Handles B_Apagar_Filial.Click
        Me.Tela_Pai.DChecker.Forcar_Carregar(True)
        ' With nothing selected, the user is told to pick a row and no confirmation is opened.
        If Me.Lista_Permitido.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz,
                           Me.Tela_Pai.Tela_Em_Si,
                           "Remover",
                           "Selecione ao menos uma filial para remover.",
                           Nothing,
                           Nothing,
                           False,
                           "",
                           Tamanhos_Dialogo_Modal.Medio,
                           Nothing,
                           Me.B_Apagar_Filial,
                           Nothing,
                           "",
                           TextAlignment.Center,
                           False, True, False)
            Return
        End If

        Dim Dialogo_Apagar As Dialogo
        Dialogo_Apagar = New Dialogo(Me.Tela_Pai.Tela_Raiz,
                                     Me.Tela_Pai.Tela_Em_Si,
                                     "Remover",
                                     "Deseja realmente remover a(s) filial(ais) selecionada(s)?",
                                     {"Sim", "Não"},
                                     {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                     False, "Não",
                                     Tamanhos_Dialogo_Modal.Medio,
                                     Nothing,
                                     Me.B_Apagar_Filial,
                                     False, "", True, False)

        ' Removal happens only in this callback, after the user answers; any button other than
        ' "Não" proceeds.
        AddHandler Dialogo_Apagar.Dialogo_Concluido,
        Sub(d, args)
            If d.Botao_Selecionado = "Não" Then Return
            ' The selection is copied first, so the loop walks a fixed list even if removals
            ' change the bound list and its selection; each item is cast to
            ' View_Operacoes_Filiais.
            Dim Lista_Remover As New List(Of View_Operacoes_Filiais)(From I As View_Operacoes_Filiais In Me.Lista_Permitido.SelectedItems)
            For Each Operacoes_For As View_Operacoes_Filiais In Lista_Remover
                Me.Tela_Pai.Controlador.Excluir_Filial(Operacoes_For.Codigo)
            Next
            Me.Tela_Pai.Controlador.Controlador_Operacoes_Filiais.Envia_Propriedade_Alterada("Lista_Ordenada")
            ' Once the list is empty there is nothing left to delete, so focus returns to the add
            ' button when the dialog closes.
            If Me.Tela_Pai.Controlador.Controlador_Operacoes_Filiais.Lista.Count = 0 Then
                d.Retorno_Foco = Me.B_Adicionar_Filial
            End If
            ' Enables the parent's save button so that the removals can be saved.
            Me.Tela_Pai.B_Gravar.IsEnabled = True
        End Sub
    End Sub

    ''' <summary>
    ''' Public because it is passed as the completion callback to Animar_Opacidade when the grid
    ''' fades out.
    ''' </summary>
    Public Sub Terminou_Esconder()
        Me.Grid_Filiais.Visibility = Windows.Visibility.Hidden
    End Sub

#End Region

End Class
