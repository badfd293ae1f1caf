' Sets up the mail and letter-printing screen under a
' UC_Tela_Menu_Envio_Email_Impressao_Documentos parent. Define_Tela_Pai stores that parent and
' binds the four action buttons to the user's EnvioEmailVM permissions. On Loaded the screen shows
' a loading overlay over Grid_Raiz within the parent's own parent screen, then hides it through
' Funcoes_Primarias.
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports JaltaRioControls

Imports System.Printing
Imports System.Net.Mail
Imports System.Windows
Imports System.Windows.Controls

Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Pdf.Page

Imports S9_Email.Classes
Imports S9_Email

Partial Public Class Tela_Envio_Email_Impressao_Cartas : Inherits JaltaRioTela_Acoplavel

#Region "Variáveis"

    Dim _TelaAnterior As UC_Envio_Email_Impressao_Cartas_OrdemServicao

    Dim _Relatorio_Deve_Aplicar_Cabecalho As Boolean = False

    Dim _Processo_Carga_Dados As Processo_Controle

#End Region

#Region "Implementação ITela_Edicao_Local"

    Private WithEvents _Tela_Pai As UC_Tela_Menu_Envio_Email_Impressao_Documentos
    ' Implementação
    Sub Define_Tela_Pai(Tela_Pai As ITela_Pai)

        ' Unlike the sibling screens, no grid DataContext is set here; only the action buttons are
        ' bound.
        If TypeOf Tela_Pai Is UC_Tela_Menu_Envio_Email_Impressao_Documentos Then

            _Tela_Pai = Tela_Pai

            B_Novo.DataContext = Controlador.Permissoes_Usuario_Selecionado.EnvioEmailVM
            B_Salvar.DataContext = Controlador.Permissoes_Usuario_Selecionado.EnvioEmailVM
            B_Editar.DataContext = Controlador.Permissoes_Usuario_Selecionado.EnvioEmailVM
            B_Deletar.DataContext = Controlador.Permissoes_Usuario_Selecionado.EnvioEmailVM

        End If

    End Sub

#End Region

#Region "Carregando Estrutura de Telas"

    Private WithEvents _Dialogo_Modal As Dialogo
    Private WithEvents _Dialogo_Modal_Marketplaces As Dialogo

    Private Async Sub Tela_Carregada(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' Reads _Tela_Pai.Tela_Pai, so Define_Tela_Pai must have stored a parent before Loaded;
        ' otherwise this line throws NullReferenceException.
        Mostrar_Carregamento_V2(Grid_Raiz, _Tela_Pai.Tela_Pai, 0, 0, , , "", , , , )

        Funcoes_Primarias.Esconder_Carregamento()

    End Sub

#End Region

#Region "Menu Inferior"

    Private Sub Alterar_Modelos_Click(sender As Object, e As RoutedEventArgs)
    End Sub

#End Region

    Private Sub Config_Cliqued(sender As Object, e As RoutedEventArgs)


    End Sub

    Private Sub Limpar_Nova_Cor_Item_Grid_Fornecedor_Produto(sender As Object, e As DataGridCellEditEndingEventArgs)


    End Sub


End Class
