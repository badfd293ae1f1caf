' Lists the collection steps of one account, read when the control loads, using Ordem_Conta,
' Ordem_Filial_Conta and Tipo_Conta. One Classe_Cobranca_Manutencao instance is both this
' control's DataContext and the DataContext handed to the history control that a row button opens,
' so both views read the data it holds. The steps can be printed or exported to a spreadsheet
' file. Back or Escape hides the control through an animation whose callback raises Fechou_Tela.
' Errors appear in a dialog placed on the enclosing Tela_Informacoes root when one is found.
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Ink
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports S9_Ambiente
Imports JaltaRio_Funcoes

Public Class UC_Informacoes_Historico_Cobranca
    Private _Espera_Circular As Espera_Circular

#Region "Classes"
    ''' <summary>
    ''' The setter only swaps this field and does not touch DataContext, so replacing the controller
    ''' after construction leaves the XAML bindings on the first instance.
    ''' </summary>
    Private WithEvents _Controlador_Cobranca As Classe_Cobranca_Manutencao
    Public Property Controlador_Cobranca As Classe_Cobranca_Manutencao
        Get
            Return _Controlador_Cobranca
        End Get
        Set(value As Classe_Cobranca_Manutencao)
            _Controlador_Cobranca = value
        End Set
    End Property
    ''' <summary>
    ''' These three values are read only when Loaded fires, so they must be set before the control
    ''' is shown.
    ''' </summary>
    Public Property Ordem_Conta As Integer
    Public Property Tipo_Conta As String
    Public Property Ordem_Filial_Conta As Integer

#End Region
    ''' <summary>
    ''' Borda_Fundo_Modulo is passed straight to Estilo_Borda_Externa, including when it is Nothing.
    ''' </summary>
    Public Sub New(Optional Borda_Fundo_Modulo As Ambiente.Estilo_Borda_Fundo_Modulos = Nothing)

        ' Esta chamada é requerida pelo designer.
        InitializeComponent()
        Controlador_Cobranca = New Classe_Cobranca_Manutencao
        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        Border_Extensao.Estilo_Borda_Externa(Borda_Externa, Borda_Fundo_Modulo)
        ' The controller is set as DataContext after it is created, so bindings resolve against it
        ' from the start.
        Me.DataContext = Controlador_Cobranca
    End Sub

    Public Event Fechou_Tela()

    ''' <summary>
    ''' Sorting by Codigo_Funcionario selects Template_Codigo_Apelido, and sorting by
    ''' Apelido_Funcionario selects Template_Apelido_Codigo; any other sort path keeps the column's
    ''' current template.
    ''' </summary>
    Private Sub DataGrid_Ordenou(sender As Object, e As JaltaRioControls.Alterou_OrdenacaoEventArgs) Handles DataGrid_Cobranca_Historico.Alterou_Ordenacao
        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
            Dim Coluna_Template = DirectCast(e.Coluna, JaltaRioDataGridColuna_Template)
            Select Case e.SortMemberPath
                Case "Codigo_Funcionario"
                    Coluna_Template.CellTemplate = Me.FindResource("Template_Codigo_Apelido")
                Case "Apelido_Funcionario"
                    Coluna_Template.CellTemplate = Me.FindResource("Template_Apelido_Codigo")
            End Select
        End If
    End Sub

    ''' <summary>
    ''' WPF can raise Loaded again when the control re-enters the visual tree, and each time this
    ''' runs a new read.
    ''' </summary>
    Private Sub Carregado() Handles Me.Loaded
        Pesquisar()
    End Sub

    ''' <summary>
    ''' Async Sub: Carregado returns before the read finishes, and nothing here waits for it.
    ''' </summary>
    Private Async Sub Pesquisar()
        Await Controlador_Cobranca.Ler_Itens_Passos_Cobranca_Conta(Ordem_Conta, Ordem_Filial_Conta, Tipo_Conta)
    End Sub

    Private Sub JaltaRioDataGridColuna_Botao_Botao_Clicado(sender As Object, e As Botao_Clicado_EventArgs)
        ' e.Item is the clicked row, and its account keys drive the history read.
        Dim Passo = CType(e.Item, S9_Classe_Dados.View_Financeiro_Cobranca_PassosBase)
        Abrir_Historico(Passo)
    End Sub

    Private Async Sub Abrir_Historico(Passo As View_Financeiro_Cobranca_Passos)

        Try
            ' The history is read into the shared controller before the child control exists, so
            ' the child finds the data already loaded through its DataContext.
            Await Controlador_Cobranca.Ler_Historico_Cobranca(Passo.Ordem_Conta_Pagar, Passo.Ordem_Filial_Conta_Pagar, Passo.Tipo_Conta_Pagar)
        Catch ex As Exception
            ' The dialog goes on the enclosing Tela_Informacoes root when one exists, and on this
            ' control's own Tela_Raiz otherwise.
            Dim Controle_Informacoes = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Informacoes)(Me, Nothing)
            If Controle_Informacoes IsNot Nothing Then
                Dialogo.Exibir(Controle_Informacoes.Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", , , B_Voltar)
            Else
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", , , B_Voltar)
            End If
            ' Stops here so no history view opens after a failed read.
            Exit Sub
        End Try

        ' B_Voltar is the control that gets focus back when the history closes. Passing Nothing as
        ' the border makes the child skip its style lookup.
        Dim Novo_Controle = New UC_Informacoes_Historico_Cobranca_Historico(B_Voltar, Nothing, Controlador_Cobranca)

        ' In the S9_Gestao module the history opens as a tab inside Gestao's child-form
        ' collection. Every other module opens it as a screen over Menu_Inicial.
        Select Case Tipo_Modulo

            Case Is = Ambiente.Tipo_Modulo.S9_Gestao

                Modulo_Animacoes.Abrir_Aba_Modulo(Me, Novo_Controle,
                               False, S9_Ambiente.Ambiente.Gestao.Abas_Form_Filho, S9_Ambiente.Ambiente.Gestao.Form_Filho_Aberto,
                               S9_Ambiente.Ambiente.Gestao.Animacao_Abertura_Aba_Form_Depois_do_Pai_Pronto, Nothing, Nothing, Nothing,
                               True, False,
                               False, Nothing, Nothing,
                               Nothing, Nothing, Nothing,
                               Nothing, Nothing, Nothing)
            Case Else
                Modulo_Animacoes.Abrir_Tela_Modulo(Me, Novo_Controle,
                False, S9_Ambiente.Ambiente.Menu_Inicial.Tela_Aberta,
                     S9_Ambiente.Ambiente.Menu_Inicial.Animacao_Abertura_Form_Depois_do_Pai_Pronto, Nothing, Nothing, Nothing,
                     True, False,
                     Nothing, Nothing, Nothing)

        End Select

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Fechou_Tela is raised from the callback handed to Ocultar_Tela, not directly by this
        ' handler.
        Modulo_Animacoes.Ocultar_Tela(Me,
                                      200,
                                      0,
                                      True,
                                      Sub()
                                          RaiseEvent Fechou_Tela()
                                      End Sub,
                                      False,
                                      Nothing)
    End Sub

    Private Sub UC_Informacoes_Historico_Cobranca_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Handled stays True only for Escape, so every other key keeps routing to the rest of the
        ' tree.
        e.Handled = True
        Select Case e.Key
            Case Key.Escape
                B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub B_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Click

        Try

            ' Any failure while printing appears as a dialog on the enclosing Tela_Informacoes
            ' root.
            Me.DataGrid_Cobranca_Historico.Imprimir("Passos de Cobrança")

        Catch ex As Exception
            Dim Controle = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Informacoes)(Me, Nothing)
            Dialogo.Exibir(Controle.Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", , , B_Imprimir)
        End Try

    End Sub


    Private Sub B_Exportar_Excel_Click(sender As Object, e As RoutedEventArgs) Handles B_Exportar_Excel.Click
        Dim Controle_Informacoes = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Informacoes)(Me, Nothing)
        ' The partner name comes from the current Cli_For row of the enclosing Tela_Informacoes
        ' controller and goes into the suggested file name.
        Dim Nome_Parceiro = DirectCast(Controle_Informacoes.Controlador, JaltaRio_Classe_Dados.JaltaRioClasse_Dados(Of S9_Classe_Dados.Cli_For, S9_Classe_Dados.S9DbContext)).Linha.Nome
        Dim Caminho_Arquivo As String = ""
        Dim My_Save_File_Dialog = New System.Windows.Forms.SaveFileDialog With {
            .InitialDirectory = S9_Ambiente.Ambiente.Sistema.StartUpPath,
            .FileName = $"{S9_Ambiente.Ambiente.Sistema.StartUpPath}\Passos de Cobrança - {Nome_Parceiro}.xls",
            .Filter = "XLS (*.xls) | *.xls"
        }
        ' Cancelling the dialog or confirming an empty name leaves the method before any file is
        ' created.
        If My_Save_File_Dialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            If String.IsNullOrEmpty(My_Save_File_Dialog.FileName) Then
                Exit Sub
            Else
                Caminho_Arquivo = My_Save_File_Dialog.FileName
            End If
        Else
            Exit Sub
        End If

        Try

            ' The workbook is filled from Lista_Passos_Conta using the grid's columns and is
            ' saved. Using disposes the document even when filling throws.
            Using Spread_Documeto = OpenXml_Document_Helper.Criar_SpreadSheet(Caminho_Arquivo)
                Me.DataGrid_Cobranca_Historico.Prepara_Dados_Exportacao(Spread_Documeto, Controlador_Cobranca.Lista_Passos_Conta, "Passos de Cobrança")
                Spread_Documeto.WorkbookPart.Workbook.Save()

                Spread_Documeto.Close()
            End Using


        Catch ex As Exception

            If Controle_Informacoes IsNot Nothing Then
                Dialogo.Exibir(Controle_Informacoes.Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", , , B_Exportar_Excel)
            Else
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", , , B_Exportar_Excel)
            End If

        End Try

    End Sub

End Class
