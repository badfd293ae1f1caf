' Code-behind for a control that lists documents in DataGrid_Documentos and lets the user delete
' or open the selected ones. Deleting takes two steps: the button click raises a Sim/Não dialog
' held in a WithEvents field, and that dialog's completion handler passes the selection to the
' parent screen's controller. Opening uses the first selected row to locate the record in the same
' controller. It then docks a viewer screen into the menu found three parent levels up. Each
' handler reaches the controller and the dialog hosts through Tela_Pai, so they work only once the
' control sits inside a Tela_Documentos_Gerenciador.
Option Explicit On
Option Strict On
Option Infer Off

Imports S9_Classes
Imports S9_Classe_Dados
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Funcoes.Modulo_Animacoes

Public Class UC_Documentos_Gerenciador_Apagar

#Region "Declarações"

    ' ---------------------------------------------------------------------------------
    ' Declarações da classe
    ' ---------------------------------------------------------------------------------
    Private WithEvents _Dialogo_Remover As Dialogo
    Private WithEvents _Controlador As Classe_Documentos_Manutencao
    ' ------------------------------------------------------------------------------------------------------------------------
    '   Lista tela parente
    ' ------------------------------------------------------------------------------------------------------------------------
    Dim _Espera_Circular_Pesquisa As Espera_Circular
    ''' <summary>
    ''' Finds the enclosing Tela_Documentos_Gerenciador by walking the visual tree on first access
    ''' and caches it in a Static local, which in an instance member is kept per control instance; a
    ''' lookup that finds nothing leaves it Nothing and is retried on the next access, but a parent
    ''' once found is never looked up again.
    ''' </summary>
    Public ReadOnly Property Tela_Pai() As Tela_Documentos_Gerenciador
        Get
            Static Dim _pai As Tela_Documentos_Gerenciador
            If _pai Is Nothing Then
                _pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Documentos_Gerenciador)(Me)
            End If
            Return _pai
        End Get
    End Property

#End Region

#Region "Sub's e Funções"

    Public Sub New()

        ' Esta chamada é requerida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub

    ''' <summary>
    ''' With an empty selection only a warning is shown; otherwise the confirmation dialog is stored
    ''' in _Dialogo_Remover so its Dialogo_Concluido event reaches the handler below, where the
    ''' deletion itself happens.
    ''' </summary>
    Private Sub B_Apagar_Selecionados_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Selecionados.Click
        If DataGrid_Documentos.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz_Gerenciador,
                           Tela_Pai.Tela_Em_Si_Gerenciador,
                           "Atenção",
                           "Selecione ao menos um documento para ser removido",
                           Tamanho:=Tamanhos_Dialogo_Modal.Padrao,
                           Botao_Focado:=B_Apagar_Selecionados)

            Exit Sub
        Else
            _Dialogo_Remover = New Dialogo(Tela_Pai.Tela_Raiz_Gerenciador,
                                          Tela_Pai.Tela_Em_Si_Gerenciador,
                                          "Atenção",
                                          "Deseja realmente remover o(s) documento(s) selecionado(s)?",
                                          {"Sim", "Não"},
                                          {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                          Tamanho:=Tamanhos_Dialogo_Modal.Padrao,
                                          Botao_Focado:=B_Apagar_Selecionados)

            Exit Sub
        End If
    End Sub

    Private Sub B_Visualizar_Documento_Click(sender As Object, e As RoutedEventArgs) Handles B_Visualizar_Documento.Click
        If DataGrid_Documentos.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz_Gerenciador,
                          Tela_Pai.Tela_Em_Si_Gerenciador,
                          "Atenção",
                          "Selecione ao menos um documento para ser removido",
                          Tamanho:=Tamanhos_Dialogo_Modal.Padrao,
                          Botao_Focado:=B_Apagar_Selecionados)

            Exit Sub
        End If

        ' SelectedValue follows the first selected item, so only one document is opened even when
        ' several rows are selected.
        Dim _View As View_Documentos = CType(DataGrid_Documentos.SelectedValue, View_Documentos)

        ' The viewer is built from Controlador.Linha, read right after Acha1 succeeds for this
        ' row's Ordem; when Acha1 returns False nothing opens and no message is shown.
        If Tela_Pai.Controlador.Acha1(_View.Ordem) Then
            Dim _Tela As New Tela_Visualizar_Documento(Tela_Pai.Controlador.Linha)
            _Tela.Configurar(Tela_Pai.Tela_Pai.Tela_Pai.Menu_Pai, Tela_Pai.Tela_Pai.Tela_Pai.Item_Anterior, "Visualização de Documentos")
            Tela_Pai.Tela_Pai.Tela_Pai.Menu_Pai.Acoplar(_Tela)
        End If
    End Sub

    Private Sub _Dialogo_Remover_Dialogo_Concluido(ByVal Dialogo As Dialogo, ByVal e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Remover.Dialogo_Concluido
        ' Only an explicit Não cancels; any other button goes ahead with the deletion.
        If Dialogo.Botao_Selecionado = "Não" Then
            Exit Sub
        End If

        Try
            ' The selected rows are copied into a new list so the controller gets a snapshot
            ' rather than the grid's live SelectedItems; any failure here, including a row that is
            ' not a View_Documentos, ends in the message dialog below.
            Tela_Pai.Controlador.Apagar_Documentos_Selecionados(New List(Of View_Documentos)(DataGrid_Documentos.SelectedItems.Cast(Of View_Documentos)))

        Catch ex As Exception
            Dialogo.Exibir(Tela_Pai.Tela_Raiz_Gerenciador,
                          Tela_Pai.Tela_Em_Si_Gerenciador,
                          "Atenção",
                          ex.Message,
                          Tamanho:=Tamanhos_Dialogo_Modal.Padrao,
                          Botao_Focado:=B_Apagar_Selecionados)

            Exit Sub
        End Try
    End Sub

#End Region

End Class
