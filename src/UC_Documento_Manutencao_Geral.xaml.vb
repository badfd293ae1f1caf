Imports System.Windows.Controls
Imports JaltaRioControls
Imports S9_Classe_Dados

''' <summary>
''' Interaction logic for UC_Documento_Manutenca_Geral.xaml
''' </summary>
Partial Public Class UC_Documento_Manutenca_Geral
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>The maintenance screen holding this tab (its controller searched and its documents).</summary>
    Private ReadOnly Property Tela As DocumentosManutencaoScreen
        Get
            Return JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of DocumentosManutencaoScreen)(Me)
        End Get
    End Property

    ''' <summary>Searches the documents again, as the screen's Buscar does.</summary>
    Private Sub B_Atualizar_Click(sender As Object, e As Windows.RoutedEventArgs) Handles B_Atualizar.Click
        Tela.Insere_Espera_Circular_Pesquisa()
        Tela.Controlador.Pesquisar()
    End Sub

    ''' <summary>Deletes the documents selected in the grid, once confirmed; none selected is refused.</summary>
    Private Sub B_Apagar_Selecionados_Click(sender As Object, e As Windows.RoutedEventArgs) Handles B_Apagar_Selecionados.Click
        Dim Selecionados = DataGrid_Documentos.SelectedItems.OfType(Of View_Documentos)().ToList()
        Try
            If Selecionados.Count > 0 AndAlso S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Deseja realmente remover o(s) documento(s) selecionado(s)?", B_Apagar_Selecionados, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não") = "Não" Then Exit Sub
            Tela.Controlador.Apagar_Documentos_Selecionados(Selecionados)
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela.Tela_Raiz, Tela.Tela_Em_Si, "Atenção", ex.Message, Icone:=S9_Funcoes.Dialogo.Icones.Erro, Botao_Foco:=B_Apagar_Selecionados)
        End Try
    End Sub

    ''' <summary>Opens the document selected in the viewer, as the documents register does.</summary>
    Private Sub B_Visualizar_Documento_Click(sender As Object, e As Windows.RoutedEventArgs) Handles B_Visualizar_Documento.Click
        Dim Documento = TryCast(DataGrid_Documentos.SelectedItem, View_Documentos)
        If Documento Is Nothing Then
            S9_Funcoes.Dialogo.Exibir(Tela.Tela_Raiz, Tela.Tela_Em_Si, "Atenção", "Selecione um documento para visualizar.", Botao_Foco:=B_Visualizar_Documento)
            Exit Sub
        End If
        Dim Visualizar As New Tela_Visualizar_Documento(Documento)
        Visualizar.Configurar(Tela.Menu_Pai, Tela.Item_Anterior, "Visualização de Documentos")
        Tela.Menu_Pai.Acoplar(Visualizar)
    End Sub

End Class
