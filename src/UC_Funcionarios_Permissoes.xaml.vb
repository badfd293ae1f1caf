' Drives an employee-permissions panel. Choosing a permission in the tree filters the parent
' screen's permission controller and rebinds the list to the filtered result. A button alternately
' checks and clears permissions. Clicking a help button inside a list row opens a help popup for
' one specific permission ID. All data lives in the parent screen's controller, so Tela_Pai must
' be set before any of these handlers run.
Option Strict Off
Imports S9_Classe_Dados
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports JaltaRio_Classe_Dados

Public Class UC_Funcionarios_Permissoes

#Region "Declarações"
    Public Property Tela_Pai As Tela_Funcionarios
    ''' <summary>
    ''' Holds the value the toggle button applies next. It starts True, so the first click checks
    ''' and the second clears.
    ''' </summary>
    Dim _Marcar As Boolean = True
#End Region

#Region "Métodos da Tela"

#Region "Geral"

#Region "Arvore"
    Private Sub Arvore_SelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles Arvore.SelectedItemChanged

        If Arvore.SelectedItem Is Nothing Then
            Exit Sub
        End If

        ' Plain TreeViewItem selections are ignored; only a selected Permissao object triggers
        ' filtering.
        If TypeOf Arvore.SelectedItem Is TreeViewItem Then
            Exit Sub
        End If

        Dim P As S9_Classes.Permissao = Arvore.SelectedItem
        Tela_Pai.Controlador.Controlador_Permissoes.Filtrar(P.ID)
        ' Clearing ItemsSource first makes the list re-read Lista_Filtrada even when the same
        ' collection instance is assigned again.
        CType(Lista_Permissoes, ItemsControl).ItemsSource = Nothing
        CType(Lista_Permissoes, ItemsControl).ItemsSource = Tela_Pai.Controlador.Controlador_Permissoes.Lista_Filtrada

    End Sub
#End Region

#Region "Marcar/Desmarcar Todos"
    Private Sub Marcar_Desmarcar_Permissoes(Marcar As Boolean)
        ' Walks the full Lista rather than the filtered one, so the toggle reaches permissions
        ' under every tree node.
        For Each C As Funcionarios_Conf In Tela_Pai.Controlador.Controlador_Permissoes.Lista
            ' Only entries with an empty Template are changed. Corporate entries are also skipped
            ' while corporate security is disabled.
            If C.Template = "" Then
                If C.Corporate = True Then
                    If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate = False Then
                        Continue For
                    End If
                End If
                C.Valor_Boolean = Marcar
            End If
        Next
    End Sub
    Private Sub B_Marcar_Desmarcar_Todos_Click1(sender As Object, e As RoutedEventArgs) Handles B_Marcar_Desmarcar_Todos.Click
        Marcar_Desmarcar_Permissoes(_Marcar)
        _Marcar = Not _Marcar
    End Sub
#End Region

#Region "Ajuda"
    Private Sub UC_Funcionarios_Permissoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Static flag stops the handler from being attached a second time when Loaded fires again.
        Static Carregado As Boolean = False
        If Carregado = True Then Exit Sub
        Carregado = True
        ' Attached to the list so mouse-ups from any row's elements bubble up to one handler.
        Me.Lista_Permissoes.AddHandler(UIElement.MouseUpEvent, New RoutedEventHandler(AddressOf ContentControl_Ajuda_MouseUp))
    End Sub
    Private Sub ContentControl_Ajuda_MouseUp(sender As Object, e As RoutedEventArgs)
        If TypeOf e.OriginalSource Is DependencyObject Then
            Dim CC As ContentControl = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of ContentControl)(e.OriginalSource, Nothing)
            If Not CC Is Nothing Then
                ' Proceeds only for clicks inside the ContentControl named B_Ajuda. The enclosing
                ' row's DataContext then tells which permission the help is for.
                If CC.Name <> "B_Ajuda" Then Exit Sub
                Dim LI As JaltaRioControls.JaltaRioListBoxItem = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of JaltaRioControls.JaltaRioListBoxItem)(e.OriginalSource, Nothing)
                If LI Is Nothing Then Exit Sub
                If Not TypeOf (LI.DataContext) Is Funcionarios_Conf Then Exit Sub
                Dim _Conf As Funcionarios_Conf = LI.DataContext
                If _Conf.ID = "OUTROS_NFE_PERMITE_EXPORTAR_XML_PROGRAMA_EXTERNO" Then
                    Exibir_Ajuda_NFe_Exportar_Programa_Externo()
                End If

            End If
        End If
    End Sub
    Private Sub Exibir_Ajuda_NFe_Exportar_Programa_Externo()
        Static AjudaPopup As Ajuda_Permissoes_NFe
        ' Keeps one popup: a new one is created only when none exists or the previous one is
        ' closed, so repeated clicks do not stack popups.
        If AjudaPopup Is Nothing OrElse AjudaPopup.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            AjudaPopup = New Ajuda_Permissoes_NFe
            AjudaPopup.Mostrar(CType(Tela_Pai, UserControl), CType(Lista_Permissoes, FrameworkElement))
        End If

    End Sub
#End Region

#End Region

#End Region

End Class
