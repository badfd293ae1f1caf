' A generic WPF control that edits which employees and which groups are attached to a security
' controller, with both lists bound to the controller's collections. Adding goes through a modal
' picker screen. When the picker is about to close, its selection is turned into detail records.
' Those are compared with the controller's current list, and the changes are applied once the
' picker has closed. Removing copies the selected rows into a Sim/Não confirmation dialog, and the
' controller deletes them only after confirmation. Ticking a checkbox in either list makes the
' controller refresh that list.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes

Partial Public Class UC_Permissoes(Of Tipo_Detalhe_Grupo As {Class, New, INotifyPropertyChanged, ITipoDetalhe_Grupo}, Tipo_Detalhe_Funcionario As {Class, New, INotifyPropertyChanged, ITipoDetalhe_Funcionario})
    Inherits UC_Permissoes

#Region "Propriedades"

    ''' <summary>
    ''' The constructor replaces this initial instance. The binding paths in Liga_ItemsSource_Listas
    ''' use this property name, so renaming it breaks both lists.
    ''' </summary>
    Public Property Controlador_Escritorio_Seguranca As Classe_Escritorio_Seguranca(Of Tipo_Detalhe_Grupo, Tipo_Detalhe_Funcionario) = New Classe_Escritorio_Seguranca(Of Tipo_Detalhe_Grupo, Tipo_Detalhe_Funcionario)
    ''' <summary>
    ''' Declared WithEvents so the Antes_Fechar handler below attaches to whichever picker instance
    ''' is assigned last. Each add action replaces the previous instance.
    ''' </summary>
    Private WithEvents _UC_Novo_Funcionario As UC_Adicionar_Funcionarios_Gravavel
    Private WithEvents _UC_Novo_Grupo As UC_Adicionar_Grupos_Gravavel

    ''' <summary>
    ''' Both containers are cast to Grid wherever a screen or dialog is opened, so passing any other
    ''' UIElement throws InvalidCastException at the first such call.
    ''' </summary>
    Private _Container As UIElement
    Private _Container_Desabilitar As UIElement

    ''' <summary>
    ''' One spinner instance is shared, so the Ocultar_Tela calls in the add routines hide the same
    ''' spinner that the click handler passed to Exibir_Tela.
    ''' </summary>
    Private ReadOnly _Espera_Circular As Espera_Circular = New Espera_Circular
    ''' <summary>
    ''' Assigning a new Dialogo to these WithEvents fields moves the Dialogo_Concluido handler to
    ''' the newest dialog.
    ''' </summary>
    Private WithEvents DLG_Apagar_Funcionarios As Dialogo
    Private WithEvents DLG_Apagar_Grupos As Dialogo

    ''' <summary>
    ''' Kept so a second help popup is not created while the current one is still open.
    ''' </summary>
    Private _permissionsHelpPopup As Ajuda_Permissoes_Escritorio

#End Region


#Region "Eventos"

    ''' <summary>
    ''' A null controller is replaced by an empty one, so the bindings and handlers below always
    ''' have a target.
    ''' </summary>
    Sub New(ByVal Controlador_Seguranca As Classe_Escritorio_Seguranca(Of Tipo_Detalhe_Grupo, Tipo_Detalhe_Funcionario), ByVal Container As UIElement, ByVal Container_Desabilitar As UIElement)

        ' esta chamada é necessária pelo designer.
        InitializeComponent()

        ' The binding paths are resolved against the control itself, which is why they start with
        ' Controlador_Escritorio_Seguranca.
        DataContext = Me
        If Controlador_Seguranca Is Nothing Then Controlador_Seguranca = New Classe_Escritorio_Seguranca(Of Tipo_Detalhe_Grupo, Tipo_Detalhe_Funcionario)
        Controlador_Escritorio_Seguranca = Controlador_Seguranca
        Liga_ItemsSource_Listas()
        _Container = Container
        _Container_Desabilitar = Container_Desabilitar

        ' Checked and Unchecked bubble up from any ToggleButton inside the rows, so ticking or
        ' unticking any checkbox in a group row refreshes the whole group list through the
        ' controller.
        Lista_Grupos_Usuarios.AddHandler(ToggleButton.CheckedEvent, New RoutedEventHandler(
            Sub()
                Controlador_Escritorio_Seguranca.Atualiza_Grupos()
            End Sub))

        Lista_Grupos_Usuarios.AddHandler(ToggleButton.UncheckedEvent, New RoutedEventHandler(
            Sub()
                Controlador_Escritorio_Seguranca.Atualiza_Grupos()
            End Sub))

        ' Same wiring for the employee list, which triggers Atualizar_Funcionarios instead.
        Lista_Usuarios.AddHandler(ToggleButton.CheckedEvent, New RoutedEventHandler(
            Sub()
                Controlador_Escritorio_Seguranca.Atualizar_Funcionarios()
            End Sub))

        Lista_Usuarios.AddHandler(ToggleButton.UncheckedEvent, New RoutedEventHandler(
            Sub()
                Controlador_Escritorio_Seguranca.Atualizar_Funcionarios()
            End Sub))

    End Sub

    Private Sub B_Adicionar_Usuario_Ou_Grupo_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Grupo.Click, B_Adicionar_Usuario.Click
        ' The button name, read from the routed source, decides which add routine runs.
        Dim Nome_Botao As String = CType(e.Source, Button).Name

        ' Ignores clicks that arrive from any other button, since only these two names have an add
        ' routine.
        If Not {"B_Adicionar_Usuario", "B_Adicionar_Grupo"}.Contains(Nome_Botao) Then
            Exit Sub
        End If

        ' Passes the shared spinner and a callback to Exibir_Tela. The callback picks the add
        ' routine by button name, and both routines later hide the same spinner before opening
        ' their picker.
        Exibir_Tela(_Espera_Circular, CType(_Container, Grid), Nothing, False, 100, 0, True,
                    Sub()
                        Select Case Nome_Botao
                            Case "B_Adicionar_Usuario"
                                Adicionar_Usuario()
                            Case "B_Adicionar_Grupo"
                                Adicionar_Grupo()
                        End Select
                    End Sub, Nothing, True, Nothing)
    End Sub

    Private Sub B_Apagar_Usuario_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Usuario.Click
        Remover_Funcionario(Lista_Usuarios.SelectedItems)
    End Sub

    Private Sub B_Apagar_Grupo_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Grupo.Click
        Remover_Grupo(Lista_Grupos_Usuarios.SelectedItems)
    End Sub

    ''' <summary>
    ''' Opens a fresh help popup only when none exists or the previous one reports Fechado, so
    ''' repeated clicks do not stack popups.
    ''' </summary>
    Private Sub B_Ajuda_Permissoes_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Permissoes.MouseUp
        If _permissionsHelpPopup Is Nothing OrElse _permissionsHelpPopup.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _permissionsHelpPopup = New Ajuda_Permissoes_Escritorio
            _permissionsHelpPopup.Mostrar(Me, B_Ajuda_Permissoes, Nothing)
        End If
    End Sub

    Private Sub UC_Permissoes_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        If Not TypeOf e.OriginalSource Is UIElement Then
            Exit Sub
        End If

        ' Looks for an enclosing Dialogo in the visual tree of the element that received the key.
        Dim Filho = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Dialogo)(CType(e.OriginalSource, UIElement), Nothing)
        If Filho IsNot Nothing Then
            Exit Sub
        End If
    End Sub

#End Region

#Region "Metodos"

    ' Adiciona_Usuario;
    Private Async Sub Adicionar_Usuario()
        ' Photos are loaded on a thread-pool thread, setting Foto_Imagem on every already-added
        ' employee. Each item is cast to Funcionarios, so any other FuncionariosBase subtype in
        ' the list would throw. The Await resumes on the UI thread, which the picker construction
        ' below needs.
        Await Task.Run(Sub()
                           Dim Fotos As New Classe_Funcionarios_Fotos
                           For Each Funcionario As FuncionariosBase In Controlador_Escritorio_Seguranca.Lista_Funcionarios_Adicionados
                               CType(Funcionario, Funcionarios).Foto_Imagem = Fotos.Configura_Foto(CType(Funcionario, Funcionarios).Ordem, 0)
                           Next
                       End Sub)

        ' After the spinner is hidden, the picker opens with the currently added employees as its
        ' starting selection.
        Ocultar_Tela(_Espera_Circular, 300, 0, True, Sub()

                                                         _UC_Novo_Funcionario = New UC_Adicionar_Funcionarios_Gravavel(CType(_Container, Grid), CType(_Container_Desabilitar, Grid), (From F In Controlador_Escritorio_Seguranca.Lista_Funcionarios_Adicionados Select F), UC_Adicionar_Funcionarios_Gravavel.Fundo_Tela.VERDE) With {.Margin = New Thickness(100)}

                                                     End Sub, False, Nothing)

    End Sub

    ''' <summary>
    ''' e is ByRef, so the changes made here to e.Lista_Funcionarios and e.Objeto_Foco are what the
    ''' closing picker sees.
    ''' </summary>
    Private Sub _UC_Novo_Funcionario_Antes_Fechar(ByRef e As Adicionar_Funcionarios_EventArgs) Handles _UC_Novo_Funcionario.Antes_Fechar
        ' Each picked employee becomes a new detail record. It is stamped with the controller's
        ' Ordem_Pai, the server date from the security context and the current user's Ordem, and
        ' its Foto is left empty.
        Dim Lista_Funcionarios = (From Funcionarios As Funcionarios In e.Lista_Funcionarios
                                  Select New Tipo_Detalhe_Funcionario With {.Ordem_Funcionario = Funcionarios.Ordem,
                                                                            .Apelido = Funcionarios.Apelido,
                                                                            .Cargo = Funcionarios.Cargo,
                                                                            .Foto = "",
                                                                            .Ordem_Pai = Controlador_Escritorio_Seguranca.Ordem_Pai,
                                                                            .Data_Alteracao = Controlador_Escritorio_Seguranca.Contexto_Seguranca_Funcionarios.MSSQL_GetDate,
                                                                            .Ordem_Funcionario_Alteracao = Ambiente.Usuario_Atual.Instancia.Ordem}).ToList

        ' Finds the first entry in the current security list flagged Dono, if there is one.
        Dim Funcionario_Adicionar As ITipoDetalhe_Funcionario = (From Funcionarios_Seguranca As ITipoDetalhe_Funcionario In Controlador_Escritorio_Seguranca.Lista_Seguranca_Funcionarios
                                                                 Where Funcionarios_Seguranca.Dono
                                                                 Select Funcionarios_Seguranca).FirstOrDefault

        Dim Igual As Boolean = False
        If Funcionario_Adicionar IsNot Nothing Then
            ' If that owner was dropped from the picker's selection, it is put back into both
            ' lists. Example: the owner has Ordem 7 and the user picks 3 and 5; the list becomes
            ' 3, 5, 7 and the owner's existing instance is kept.
            Dim Existe As Tipo_Detalhe_Funcionario = (From Funcionarios_Adicionar In Lista_Funcionarios _
                                                    Where Funcionarios_Adicionar.Ordem_Funcionario = Funcionario_Adicionar.Ordem_Funcionario _
                                                    Select Funcionarios_Adicionar).FirstOrDefault

            If Existe Is Nothing Then
                Igual = True
                Lista_Funcionarios.Add(CType(Funcionario_Adicionar, Tipo_Detalhe_Funcionario))
                e.Lista_Funcionarios.Add((From Funcionario In Controlador_Escritorio_Seguranca.Lista_Funcionarios_Adicionados
                                    Where CType(Funcionario, Funcionarios).Ordem = Funcionario_Adicionar.Ordem_Funcionario
                                    Select Funcionario).FirstOrDefault)
            End If

        End If
        ' Stored so the next opening of the picker starts from this selection.
        Controlador_Escritorio_Seguranca.Lista_Funcionarios_Adicionados = e.Lista_Funcionarios

        ' Remoção
        ' Faz parte do Update, será adicionado após o select inicial trazer os dados ja gravados

        Dim F_Novos = New List(Of ITipoDetalhe_Funcionario)(From Funcionarios_Adicionar In Lista_Funcionarios
                                                             Where Not (From Funcionarios As Tipo_Detalhe_Funcionario In Controlador_Escritorio_Seguranca.Lista_Seguranca_Funcionarios
                                                                        Select Funcionarios.Ordem_Funcionario).Contains(Funcionarios_Adicionar.Ordem_Funcionario))

        ' Entries are matched by Ordem_Funcionario. Example: current {7, 2} and picked {3, 7} give
        ' F_Novos {3} and F_Remover {2}. F_Remover holds the existing instances, so the later
        ' Remove calls find them by reference.
        Dim F_Remover = New List(Of ITipoDetalhe_Funcionario)(From Funcionarios As Tipo_Detalhe_Funcionario In Controlador_Escritorio_Seguranca.Lista_Seguranca_Funcionarios
                                                               Where Not (From Funcionarios_Remover In Lista_Funcionarios
                                                                          Select Funcionarios_Remover.Ordem_Funcionario).Contains(Funcionarios.Ordem_Funcionario))


        ' Focus goes back to the add button when the picker closes.
        e.Objeto_Foco = B_Adicionar_Usuario

        ' Executa esse trecho depois que a tela for fechada

        Me.Dispatcher.BeginInvoke(Sub()

                                      ' F_Novos and F_Remover were materialised as lists before
                                      ' queuing, so this deferred code works on the snapshot taken
                                      ' while the picker was closing.
                                      For Each Funcionarios_ In F_Novos
                                          Controlador_Escritorio_Seguranca.Lista_Seguranca_Funcionarios.Add(Funcionarios_)
                                      Next

                                      For Each Funcionarios_ In F_Remover
                                          Controlador_Escritorio_Seguranca.Lista_Seguranca_Funcionarios.Remove(Funcionarios_)
                                      Next

                                      ' The refresh runs only when the controller has a nonzero
                                      ' Ordem_Pai.
                                      If Controlador_Escritorio_Seguranca.Ordem_Pai <> 0 Then
                                          Controlador_Escritorio_Seguranca.Atualizar_Funcionarios()
                                      End If

                                      ' The change notification alone is not relied on; the delete
                                      ' button's IsEnabled binding is also re-read explicitly.
                                      Controlador_Escritorio_Seguranca.Envia_Propriedade_Alterada("Habilita_Remover_Funcionarios")
                                      Me.B_Apagar_Usuario.GetBindingExpression(Button.IsEnabledProperty).UpdateTarget()
                                  End Sub)
    End Sub

    ' Adiciona_Grupos
    Private Sub Adicionar_Grupo()
        ' Groups need no photo loading, so the spinner is hidden straight away and the group
        ' picker opens with the previously added groups.
        Ocultar_Tela(_Espera_Circular, 300, 0, True, Sub()

                                                         _UC_Novo_Grupo = New UC_Adicionar_Grupos_Gravavel(CType(_Container, Grid), CType(_Container_Desabilitar, Grid), (From F In Controlador_Escritorio_Seguranca.Lista_Grupos_Adicionados Select F)) With {.Margin = New Thickness(100)}

                                                     End Sub, False, Nothing)
    End Sub

    Private Sub _UC_Novo_Grupo_Fechou_Tela(ByRef e As Adicionar_Grupos_EventArgs) Handles _UC_Novo_Grupo.Antes_Fechar

        ' Each picked group becomes a new detail record. It carries its member list and is stamped
        ' with Ordem_Pai, the server date and the current user.
        Dim Lista_Grupos = (From Grupos_Funcionarios As Grupos_Funcionarios In e.Lista_Grupos
                            Select New Tipo_Detalhe_Grupo With {.Ordem_Pai = Controlador_Escritorio_Seguranca.Ordem_Pai,
                                                                .Ordem_Grupo = Grupos_Funcionarios.Ordem,
                                                                .Nome_Grupo = Grupos_Funcionarios.Nome,
                                                                .Lista = Grupos_Funcionarios.Lista_Funcionarios,
                                                                .Ordem_Funcionario_Alteracao = Ambiente.Usuario_Atual.Instancia.Ordem,
                                                                .Data_Alteracao = Controlador_Escritorio_Seguranca.Contexto_Seguranca_Grupos.MSSQL_GetDate,
                                                                .Validacao = ""}).ToList

        ' Kept as the starting selection for the next opening of the group picker.
        Controlador_Escritorio_Seguranca.Lista_Grupos_Adicionados = e.Lista_Grupos

        e.Objeto_Foco = B_Adicionar_Grupo

        Me.Dispatcher.BeginInvoke(Sub()
                                      ' Unlike employees, the group list is cleared and refilled,
                                      ' so every existing entry is replaced by a new instance even
                                      ' if the group was already present.
                                      Controlador_Escritorio_Seguranca.Lista_Seguranca_Grupos.Clear()
                                      For Each Funcionarios_ In Lista_Grupos
                                          Controlador_Escritorio_Seguranca.Lista_Seguranca_Grupos.Add(Funcionarios_)
                                      Next

                                      ' The same nonzero Ordem_Pai condition as for employees
                                      ' guards the refresh.
                                      If Controlador_Escritorio_Seguranca.Ordem_Pai <> 0 Then
                                          Controlador_Escritorio_Seguranca.Atualiza_Grupos()
                                      End If

                                      Controlador_Escritorio_Seguranca.Envia_Propriedade_Alterada("Habilita_Remover_Grupos")
                                      Me.B_Apagar_Grupo.GetBindingExpression(Button.IsEnabledProperty).UpdateTarget()
                                  End Sub)
    End Sub

    ''' <summary>
    ''' Any button other than "Não" counts as confirmation.
    ''' </summary>
    Private Sub DLG_Apagar_Funcionarios_Dialogo_Concluido(ByVal Dialogo As Dialogo, ByVal e As Dialogo_Concluido_EventArgs) Handles DLG_Apagar_Funcionarios.Dialogo_Concluido

        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        ' The list comes back from the dialog's extra parameter, which Remover_Funcionario filled
        ' with a copy of the selection.
        Dim Remover As List(Of Tipo_Detalhe_Funcionario) = CType(e.Parametros_Adicionais, List(Of Tipo_Detalhe_Funcionario))
        Try
            Controlador_Escritorio_Seguranca.Remove_Funcionario(Remover)
            ' When one employee remains after removal, focus returns to the add button.
            If Controlador_Escritorio_Seguranca.Lista_Seguranca_Funcionarios.Count = 1 Then
                Dialogo.Retorno_Foco = B_Adicionar_Usuario
            End If
        Catch ex As Exception
            ' A controller failure is shown as an error dialog with the exception message instead
            ' of propagating.
            S9_Funcoes.Dialogo.Exibir(CType(_Container, Grid), CType(_Container_Desabilitar, Grid), "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

        ' Runs whether or not the removal succeeded, so the delete button reflects the list's
        ' current state.
        B_Apagar_Usuario.GetBindingExpression(Button.IsEnabledProperty).UpdateTarget()

    End Sub

    ''' <summary>
    ''' An empty selection shows an informational dialog that returns focus to the delete button,
    ''' and no confirmation is opened.
    ''' </summary>
    Public Sub Remover_Funcionario(ByVal Lista As IList)

        If Lista.Count = 0 Then
            Dialogo.Exibir(CType(_Container, Grid), CType(_Container_Desabilitar, Grid), "Remover", "Selecione ao menos um funcionário para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Apagar_Usuario, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' SelectedItems is copied, with each item cast to Tipo_Detalhe_Funcionario, so the dialog
        ' holds a fixed list even if the selection changes while it is open.
        Dim Remover = New List(Of Tipo_Detalhe_Funcionario)((From A As Tipo_Detalhe_Funcionario In Lista Select A))
        ' The copy travels as the dialog's extra parameter and reaches the Dialogo_Concluido
        ' handler unchanged.
        DLG_Apagar_Funcionarios = New Dialogo(CType(_Container, Grid), CType(_Container_Desabilitar, Grid), "Remover", "Deseja realmente remover o(s) funcionário(s) selecionado(s) ?",
                                              {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Pequeno, Remover, B_Apagar_Usuario, False, "", True, False)

    End Sub

    Public Sub Remover_Grupo(ByVal Lista As IList)

        ' The same empty-selection check as for employees, with focus returned to the group delete
        ' button.
        If Lista.Count = 0 Then
            Dialogo.Exibir(CType(_Container, Grid), CType(_Container_Desabilitar, Grid), "Remover", "Selecione ao menos um grupo para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Apagar_Grupo, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' A fixed copy of the selected groups, cast to Tipo_Detalhe_Grupo, is handed to the
        ' confirmation dialog.
        Dim Remover = New List(Of Tipo_Detalhe_Grupo)((From A As Tipo_Detalhe_Grupo In Lista Select A))
        DLG_Apagar_Grupos = New Dialogo(CType(_Container, Grid), CType(_Container_Desabilitar, Grid), "Remover", "Deseja realmente remover o(s) grupo(s) selecionado(s) ?",
                                              {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Pequeno, Remover, B_Apagar_Grupo, False, "", True, False)

    End Sub

    ''' <summary>
    ''' Mirrors the employee confirmation, except focus moves to the add button only when no groups
    ''' remain.
    ''' </summary>
    Private Sub DLG_Apagar_Grupos_Dialogo_Concluido(ByVal Dialogo As Dialogo, ByVal e As Dialogo_Concluido_EventArgs) Handles DLG_Apagar_Grupos.Dialogo_Concluido

        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        Dim Remover As List(Of Tipo_Detalhe_Grupo) = CType(e.Parametros_Adicionais, List(Of Tipo_Detalhe_Grupo))
        Try
            ' A failure here is reported in an error dialog, and the delete button's state is
            ' still re-read afterwards.
            Controlador_Escritorio_Seguranca.Remove_Grupos(Remover)
            If Controlador_Escritorio_Seguranca.Lista_Seguranca_Grupos.Count = 0 Then
                Dialogo.Retorno_Foco = B_Adicionar_Grupo
            End If
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(CType(_Container, Grid), CType(_Container_Desabilitar, Grid), "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

        B_Apagar_Grupo.GetBindingExpression(Button.IsEnabledProperty).UpdateTarget()

    End Sub

    ''' <summary>
    ''' The controller-collection bindings are replaced with a path-less binding, so the lists stop
    ''' following those collections until Liga_ItemsSource_Listas restores them.
    ''' </summary>
    Public Sub Desliga_ItemsSource_Listas()
        Me.Lista_Grupos_Usuarios.SetBinding(ItemsControl.ItemsSourceProperty, New Binding With {.Path = New PropertyPath("")})
        Me.Lista_Usuarios.SetBinding(ItemsControl.ItemsSourceProperty, New Binding With {.Path = New PropertyPath("")})
    End Sub

    ''' <summary>
    ''' These paths resolve from the DataContext set in the constructor. A new controller assigned
    ''' to the property is not tracked, because it does not raise change notification; these
    ''' bindings must be rebuilt to follow it.
    ''' </summary>
    Public Sub Liga_ItemsSource_Listas()
        Me.Lista_Grupos_Usuarios.SetBinding(ItemsControl.ItemsSourceProperty, New Binding With {.Path = New PropertyPath("Controlador_Escritorio_Seguranca.Lista_Seguranca_Grupos")})
        Me.Lista_Usuarios.SetBinding(ItemsControl.ItemsSourceProperty, New Binding With {.Path = New PropertyPath("Controlador_Escritorio_Seguranca.Lista_Seguranca_Funcionarios")})
    End Sub

#End Region

End Class
