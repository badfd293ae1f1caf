' A dockable WPF screen that generates a fiscal memory file through a Classe_Fiscal_Arq_MF
' controller built from a Tipo_Geracao description and bound as the DataContext. When both date
' and COO ranges are allowed, the constructor shows the radio choice and starts in COO mode. The
' Gerar button or F2 asks for confirmation when no range is defined, then runs the controller's
' Gerar on a worker thread and shows any exception in a modal dialog. Escape closes the screen.
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_Funcoes.Funcoes_String
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Ambiente.Enumerador

Public Class UC_Fiscal_Rel_Arq_MF
    Inherits JaltaRioTela_Acoplavel

    Private WithEvents _Controlador As Classe_Fiscal_Arq_MF
    Public ReadOnly Property Controlador As Classe_Fiscal_Arq_MF
        Get
            Return _Controlador
        End Get
    End Property

    Private _Titulo As String
    Public ReadOnly Property Titulo As String
        Get
            Return _Titulo
        End Get
    End Property

    Public Sub New(Tipo As Tipo_Geracao)

        ' Chamada necessária pelo designer.
        InitializeComponent()

        ' Intervalo may start as a combination of flags; the block below narrows it when both
        ' modes are present.
        _Controlador = New Classe_Fiscal_Arq_MF(Tipo.Arquivo) With {.Intervalo = Tipo.Tipo_Intervalo}
        _Titulo = Tipo.Titulo

        ' Carregar o DataContext da tela de cadastro.
        Me.DataContext = _Controlador

        'Estilo da Borda Externa
        Border_Extensao.Estilo_Borda_Externa(Borda_Externa, Tipo.Borda_Externa)

        ' Both flags must be set. For example, Por_Data Or Por_Coo shows the radios and leaves the
        ' controller with Por_Coo alone, so it works in one mode at a time.
        If Tipo.Tipo_Intervalo.HasFlag(Fiscal_Intervalo_Geracao_Arquivos.Por_Data) AndAlso Tipo.Tipo_Intervalo.HasFlag(Fiscal_Intervalo_Geracao_Arquivos.Por_Coo) Then
            Boder_Radios.Visibility = Windows.Visibility.Visible
            _Controlador.Intervalo = Fiscal_Intervalo_Geracao_Arquivos.Por_Coo
        End If

    End Sub

    ''' <summary>
    ''' Carries the values the constructor reads. Borda_Externa defaults to Nenhum when the caller
    ''' leaves it unset.
    ''' </summary>
    Public Class Tipo_Geracao

        Public Property Arquivo As Fiscal_Tipo_Leitura_MF
        Public Property Titulo As String
        Public Property Tipo_Intervalo As Fiscal_Intervalo_Geracao_Arquivos
        Public Property Borda_Externa As S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos = S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Nenhum

    End Class

    Private Sub B_Gerar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gerar.Click

        ' Only Indefinido triggers the slow-operation warning. Answering "Não", which is also the
        ' dialog's default button, cancels the run.
        If _Controlador.Intervalo = Fiscal_Intervalo_Geracao_Arquivos.Indefinido Then
            If Dialogo_Modal.Mostrar("Atenção", "Essa função poderá demorar muito tempo para executar. Deseja continuar?", B_Gerar, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Pequeno) = "Não" Then
                Exit Sub
            End If
        End If

        Gerar()

    End Sub

    Private Async Sub Gerar()

        Try
            ' Task.Run keeps the UI thread free during generation. An exception from Gerar
            ' resurfaces at the Await, back on the UI thread, where the dialog can be shown.
            Await Task.Run(AddressOf GerarPeloControlador)
        Catch ex As Exception
            S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", ex.Message, B_Gerar, Nothing, Nothing, False, "OK", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno)
        End Try

    End Sub

    Private Sub GerarPeloControlador()

        _Controlador.Gerar()

    End Sub

    Private Sub UC_Fiscal_Rel_Arq_MF_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown

        ' The key is marked handled up front, and only F2 and Escape keep that mark. Any other key
        ' is released so it reaches the focused child, since this preview handler runs before the
        ' child does.
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                ' Honouring IsEnabled keeps F2 from starting a run the button itself would not
                ' allow.
                If B_Gerar.IsEnabled = True Then B_Gerar_Click(sender, e)
            Case Key.Escape
                Fechar(False)
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub UC_Fiscal_Rel_Arq_MF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

    End Sub

    Private Sub Por_COO_Checked(sender As Object, e As RoutedEventArgs) Handles Por_COO.Checked
        ' The null check covers Checked firing while the XAML is still loading, before the named
        ' box is assigned.
        If COO_Inicial IsNot Nothing Then
            COO_Inicial.Focus()
            COO_Inicial.SelectionLength = 0
        End If
    End Sub

    Private Sub Por_Data_Checked(sender As Object, e As RoutedEventArgs) Handles Por_Data.Checked
        If Data_Inicial IsNot Nothing Then
            Data_Inicial.Focus()
            Data_Inicial.SelectionLength = 0
        End If
    End Sub

End Class
