Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classe_Dados
Imports JaltaRioControls
Imports S9_Funcoes
''' <summary>
''' Interaction logic for UC_Documento_Manutencao_Geral_Altera_Data.xaml
''' </summary>
Partial Public Class UC_Documento_Manutencao_Geral_Altera_Data
    Inherits UserControl

    ''' <summary>
    ''' Gives the documents selected on the general tab the date typed (the date to change of the selected one) and
    ''' searches again; refused with no document selected or no date.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Dim Tela = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of DocumentosManutencaoScreen)(Me)
        Dim Geral = TryCast(Tela.Aba_Geral.UserControl, UC_Documento_Manutenca_Geral)
        Try
            Tela.Controlador.Alterar_Documentos_Data_Selecionada(If(Geral Is Nothing, New List(Of View_Documentos), Geral.DataGrid_Documentos.SelectedItems.OfType(Of View_Documentos)().ToList()))
            Tela.Controlador.Pesquisar()
            Modulo_Animacoes.Ocultar_Tela(Me)
        Catch ex As Exception
            e.Ocorreu_Erro = True
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Icone:=Dialogo.Icones.Erro, Botao_Foco:=Data_Alterar)
        End Try
    End Sub

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        ' Hides this panel itself, the one Exibir_Tela showed over the host screen.
        Modulo_Animacoes.Ocultar_Tela(Me)
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
