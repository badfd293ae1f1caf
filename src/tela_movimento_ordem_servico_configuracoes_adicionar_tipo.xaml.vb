' Implements a WPF screen for adding or editing an order-service type, working on the current row
' (Linha) and the list held by the parent screen's Controlador_Tipos. A DirtyChecker watches the
' screen's controls and enables the save button only while something has changed. Start is called
' again after the first load, after each save and after a new row, so the current values become
' the unchanged baseline. A successful save either adds a new list item or updates the matching
' one. Validation exceptions mark the save as failed and are shown in a dialog. F2, F5 and Escape
' map to save, new and back.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_DirtyChecker
Imports S9_Funcoes
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports JaltaRio_Classe_Dados

Public Class Tela_Movimento_Ordem_Servico_Configuracoes_Adicionar_Tipo

    Private _Editando As Boolean = False

    ''' <summary>
    ''' Must be assigned before any button, key or save runs, since every handler reaches the
    ''' controller through it.
    ''' </summary>
    Public Property Tela_Pai As Tela_Movimento_Ordem_Servico_Configuracoes_Gerais

    Public Sub New()
        InitializeComponent()
        _DChecker = New DirtyChecker
        ' Makes the checker track the controls of this screen.
        _DChecker.Container = Me
    End Sub

#Region "Dirty"
    Private WithEvents _DChecker As DirtyChecker
    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' The save button is enabled only while there are unsaved changes.
        B_Gravar_Tipo.IsEnabled = e.Dirty
    End Sub

#End Region

#Region "Validação"

    Private Sub B_Gravar_Valida_Gravacao(ByVal sender As Object, ByVal e As Valida_GravacaoEventArgs) Handles B_Gravar_Tipo.Valida_Gravacao
        Dim Erro As String
        Dim Objeto As System.Windows.Controls.Control = B_Gravar_Tipo
        Erro = ""

        Try
            Dim NovoRegistro As Boolean
            ' Read before Gravar_Linha, so the choice below reflects the row as it was before
            ' saving; an Ordem of 0 means a new record.
            NovoRegistro = Tela_Pai.Controlador.Controlador_Tipos.Linha.Ordem = 0

            Tela_Pai.Controlador.Controlador_Tipos.Gravar_Linha()
            If NovoRegistro Then
                Dim Tipo_Aux As New Configuracoes_Ordem_Servico_Tipos
                ' A new instance is filled from Linha and added, instead of adding Linha itself.
                Objetos.Transfere_Dados(Of Configuracoes_Ordem_Servico_Tipos, Configuracoes_Ordem_Servico_Tipos)(Tela_Pai.Controlador.Controlador_Tipos.Linha, Tipo_Aux)
                Tela_Pai.Controlador.Controlador_Tipos.Lista.Add(Tipo_Aux)
            Else
                ' Matches on Ordem and takes the first hit; if none matches, the list is left as
                ' it is.
                Dim Tipo_Aux As Configuracoes_Ordem_Servico_Tipos = (From Tipo As Configuracoes_Ordem_Servico_Tipos In (From s As Configuracoes_Ordem_Servico_Tipos In Tela_Pai.Controlador.Controlador_Tipos.Lista) Where Tipo.Ordem = Tela_Pai.Controlador.Controlador_Tipos.Linha.Ordem Select Tipo).FirstOrDefault

                If Tipo_Aux IsNot Nothing Then
                    Objetos.Transfere_Dados(Of Configuracoes_Ordem_Servico_Tipos, Configuracoes_Ordem_Servico_Tipos)(Tela_Pai.Controlador.Controlador_Tipos.Linha, Tipo_Aux)
                End If
            End If

            ' Resets the baseline to the saved values, which disables the save button again.
            _DChecker.Start()
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            e.Ocorreu_Erro = True
            Erro = ex.Message

            ' Only a "Nome" error is attached to the Tipo control and makes it the dialog's
            ' target; otherwise the target stays the save button.
            If ex.Nome_Campo = "Nome" Then
                Objeto = Tipo
                Tipo.Mensagem_Erro = ex.Message
            End If

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Erro, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Objeto)
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            Erro = ex.Message

            If ex.Nome_Campo = "Nome" Then
                Objeto = Tipo
                Tipo.Mensagem_Erro = ex.Message
            End If

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Erro, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Objeto)
        Catch ex As Exception
            e.Ocorreu_Erro = True
            Erro = ex.Message

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", Erro, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Objeto)
        End Try
    End Sub

#End Region

#Region "Botões"

    Private Sub B_Novo_Click() Handles B_Novo_Tipo.Click
        ' Returns without changes when there are unsaved edits and the user does not confirm.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Tipo, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Return
        ' Paused while the row is replaced and the title changed, so that reset is not taken as an
        ' edit; Start then takes the blank row as baseline.
        _DChecker.Pausado = True

        Tela_Pai.Controlador.Controlador_Tipos.Nova_Linha()
        Tela_Pai.Controlador.Controlador_Tipos.Configura_Titulo_Tipo("Adicionar Tipo")
        Tipo.Focus()

        _DChecker.Start()
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar_Tipo.Click
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Tipo, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Return
        Tela_Pai.Remove_Tela_Tipo()
    End Sub

#End Region

#Region "Teclas"

    Private Sub Tela_Movimento_Ordem_Servico_Configuracoes_Adicionar_Situacao_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Assumes the key is handled; Case Else clears this so other keys keep their normal
        ' behaviour.
        e.Handled = True

        Select Case e.Key
            Case Key.F2 'Grava as informações
                ' F2 saves only when the checker has enabled the button, that is, when there are
                ' changes.
                If B_Gravar_Tipo.IsEnabled Then
                    B_Gravar_Tipo.Focus()
                    B_Gravar_Tipo.Gravar(False)
                End If
            Case Key.F5 'Novo
                B_Novo_Click()
            Case Key.Escape 'Voltar
                B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region

#Region "Eventos da Tela"

    Private Sub Tela_Movimento_Ordem_Servico_Configuracoes_Adicionar_Situacao_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Tipo.Focus()
        ' Static keeps its value across Loaded events of this instance, so focus is set on every
        ' load but the baseline is taken only on the first.
        Static Primeira_Vez As Boolean = True
        If Not Primeira_Vez Then Return
        Primeira_Vez = False

        _DChecker.Start()
    End Sub

#End Region

End Class
