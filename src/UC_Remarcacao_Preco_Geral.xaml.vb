' Shows the price-remarking rules of the parent screen in a grid and passes add, edit and remove
' actions to that screen's controller. When a name is typed for a new, unsaved configuration, it
' also loads an existing configuration with that exact name. Every handler reads Tela_Pai, so the
' parent screen must be assigned before any event fires.
Imports System.Linq.Expressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes

Partial Public Class UC_Remarcacao_Preco_Geral
    Inherits UserControl

    ' '''''''''''''''''''
    ' ' VARIAVEIS GLOBAIS
    Private _Tela_Pai As Tela_Remarcacao_Preco

    Public Property Tela_Pai As Tela_Remarcacao_Preco
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_Remarcacao_Preco)
            _Tela_Pai = value
        End Set
    End Property

    Private Sub PART_Adicionar_Click(sender As Object, e As RoutedEventArgs) Handles PART_Adicionar.Click
        ' With Habilita_Corporate off, adding is refused once the rule list holds exactly one
        ' rule, and the dialog points the user to B_Novo.
        If Not Ambiente.Seguranca.Habilita_Corporate AndAlso Me.Tela_Pai.Controlador.Controlador_Regras.Lista.Count = 1 Then
            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Atenção", "Na versão Advanced é possível lançar apenas uma Regra de Remarcação por vez. Para lançar outra regra, primeiro clique em Novo.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Tamanho_Medio, Nothing, Me.Tela_Pai.B_Novo)
            Exit Sub
        End If

        ' The order is fixed: DChecker is forced to load, the configuration screen is shown, and
        ' only then is the new rule row created.
        Me.Tela_Pai.DChecker.Forcar_Carregar()
        ' The new rule is created with the Ordem of the configuration currently loaded in the
        ' controller.
        Me.Tela_Pai.Exibir_Tela_Nova_Configuracao()
        '
        Me.Tela_Pai.Controlador.Controlador_Regras.Nova_Linha(Me.Tela_Pai.Controlador.Linha.Ordem)
    End Sub

    Private Sub PART_Editar_Click() Handles PART_Editar.Click
        Dim vRegra As View_Remarcacao_Precos_Regras

        If Me.Grid_Filtros.SelectedItem Is Nothing Then
            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Editar", "Selecione uma regra para editar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Tamanho_Medio, Nothing, Me.PART_Editar, Nothing, "", TextAlignment.Center, False, True, False)
            '
            Exit Sub
        End If

        ' The controller is positioned on the selected rule by its Ordem before the configuration
        ' screen opens, so that screen works on that rule.
        vRegra = Me.Grid_Filtros.SelectedItem
        '
        Me.Tela_Pai.Controlador.Controlador_Regras.Acha1(vRegra.Ordem)
        Me.Tela_Pai.Exibir_Tela_Nova_Configuracao()
    End Sub

    Private Sub PART_Remover_Click(sender As Object, e As RoutedEventArgs) Handles PART_Remover.Click
        Dim vListaRegras As List(Of View_Remarcacao_Precos_Regras)

        If Me.Grid_Filtros.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Remover", "Selecione uma regra para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Tamanho_Medio, Nothing, Me.PART_Remover)
            '
            Exit Sub
        End If

        ' The selection is copied to a list now, so the confirm handler deletes the rules that
        ' were selected at click time, even if the grid selection changes while the dialog is
        ' open.
        vListaRegras = Me.Grid_Filtros.SelectedItems.Cast(Of View_Remarcacao_Precos_Regras).ToList
        Dim dlg As Dialogo
        ' The dialog's default button is "Não", so a plain confirm keystroke does not delete
        ' anything.
        dlg = New Dialogo(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover do banco de dados a(s) regra(s) selecionada(s)?", _
                                  {"Sim", "Não"}, _
                                  {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, _
                                  False, "Não", Tamanhos_Dialogo_Modal.Tamanho_Medio, _
                                  Nothing, Me.Tela_Pai.B_Novo)

        Me.Tela_Pai.DChecker.Forcar_Carregar()

        ' This runs when the dialog closes. Any answer other than "Não" removes the rules from the
        ' controller's list, writes that list to the database and then refreshes the grid buttons.
        AddHandler dlg.Dialogo_Concluido, Sub(d As Dialogo, args As Dialogo_Concluido_EventArgs)
                                              If d.Botao_Selecionado = "Não" Then
                                                  Exit Sub
                                              End If

                                              '
                                              Me.Tela_Pai.Controlador.Controlador_Regras.Excluir(vListaRegras)
                                              Me.Tela_Pai.Controlador.Controlador_Regras.Gravar_Lista()
                                              '
                                              Me.Tela_Pai.Habilita_Botoes_Grid()
                                          End Sub
    End Sub

    Private Sub UC_Remarcacao_Preco_Geral_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            Case Key.F7
        End Select
    End Sub

    ''' <summary>
    ''' A double-click opens the rule for editing only when a row is selected and
    ''' Verifica_Se_Clicou_Celula_Grid reports that the click landed on a cell.
    ''' </summary>
    Private Sub Grid_Filtros_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Grid_Filtros.MouseDoubleClick
        If Me.Grid_Filtros.SelectedItem Is Nothing Then
            Exit Sub
        End If
        '
        If Funcoes.Verifica_Se_Clicou_Celula_Grid(e) = False Then
            Exit Sub
        End If

        If TypeOf Me.Grid_Filtros.SelectedItem Is View_Remarcacao_Precos_Regras Then
            Me.PART_Editar_Click()
        End If
    End Sub

    ' NOME
    Private Sub Nome_Configuracao_LostFocus(sender As Object, e As RoutedEventArgs) Handles Nome_Configuracao.LostFocus
        ' The name lookup runs only for a new record: it stops while the screen is editing, when
        ' the name is blank, or when the loaded configuration already has a nonzero Ordem.
        If Me.Tela_Pai.Editando = True Then
            Exit Sub
        End If

        If Me.Nome_Configuracao.Text.Trim.Length = 0 Then
            Exit Sub
        End If
        '
        If Me.Tela_Pai.Controlador.Linha.Ordem <> 0 Then
            Exit Sub
        End If

        Dim vNome As String

        vNome = Me.Nome_Configuracao.Text

        ' If focus moved to a button, B_Novo and B_Voltar cancel the lookup. B_Gravar continues
        ' only when Busca_Nome_Repetido returns a non-empty result; an empty result exits.
        If TypeOf Keyboard.FocusedElement Is Button Then
            Select Case DirectCast(Keyboard.FocusedElement, Button).Name
                Case Me.Tela_Pai.B_Novo.Name
                    Exit Sub

                Case Me.Tela_Pai.B_Gravar.Name
                    If Me.Tela_Pai.Controlador.Busca_Nome_Repetido(vNome) = "" Then
                        '
                        Exit Sub
                    End If

                Case Me.Tela_Pai.B_Voltar.Name
                    Exit Sub
            End Select
        End If

        '
        Dim vAchou As Boolean

        ' Searches Remarcacao_Precos for an exact match on Nome. A match is left in
        ' Linha_Pesquisa, and its Ordem is then used to open that configuration for editing.
        vAchou = Me.Tela_Pai.Controlador.Acha1_Pesquisa(Of Remarcacao_Precos, Remarcacao_Precos)(Function(R) R.Nome = vNome, _
             Function(R) R)

        If vAchou = True Then
            ' DChecker is paused before Editar loads the found record.
            Me.Tela_Pai.DChecker.Pausado = True
            Me.Tela_Pai.Editar(CType(Me.Tela_Pai.Controlador.Linha_Pesquisa, Remarcacao_Precos).Ordem)
        End If
    End Sub

End Class
