Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Documents
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes

''' <summary>
''' A message being written (new, to a recent contact, a reply or forward, a draft reopened) or read: its
''' recipients are chosen among the active employees, its text is written as rich text; Enviar sends it, the draft
''' button keeps it in the drafts. Fechou_Tela is raised when it closes.
''' </summary>
Partial Public Class UC_Escritorio_Mensagem_Nova_Mensagem

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Event Fechou_Tela()

    Private ReadOnly _Controlador As Classe_Mensagens
    Private _Mensagem As View_Mensagens
    Private ReadOnly _Somente_Leitura As Boolean

    ''' <summary>A new message.</summary>
    Public Sub New(Controlador As Classe_Mensagens)
        Me.New(Controlador, Controlador.Prepara_Nova_Mensagem(), False)
    End Sub

    ''' <summary>A new message to a recent contact.</summary>
    Public Sub New(Controlador As Classe_Mensagens, Recente As Ultimos_Acessos_Funcionarios)
        Me.New(Controlador, Controlador.Prepara_Nova_Mensagem(), False)
        If Recente IsNot Nothing Then
            _Mensagem.NView_Mensagens_Funcionarios.Add(New View_Mensagens_Funcionarios With {.Ordem_Funcionario = Recente.Codigo_Inteiro, .Apelido = Recente.Apelido})
        End If
    End Sub

    ''' <summary>A message read (not changed).</summary>
    Public Sub New(Controlador As Classe_Mensagens, Mensagem As View_Mensagens)
        Me.New(Controlador, Mensagem, True)
    End Sub

    ''' <summary>A reply, reply to all or forward of the message; Nova reopens a draft to go on writing it.</summary>
    Public Sub New(Controlador As Classe_Mensagens, Mensagem As View_Mensagens, Tipo As Classe_Mensagens.Tipo_Nova_Mensagem)
        Me.New(Controlador, If(Tipo = Classe_Mensagens.Tipo_Nova_Mensagem.Nova, Mensagem, Controlador.Prepara_Resposta_Encaminhada(Tipo, Mensagem)), False)
    End Sub

    Private Sub New(Controlador As Classe_Mensagens, Mensagem As View_Mensagens, Somente_Leitura As Boolean)
        InitializeComponent()
        _Controlador = Controlador
        _Mensagem = Mensagem
        _Somente_Leitura = Somente_Leitura
        If _Mensagem.NView_Mensagens_Funcionarios Is Nothing OrElse (_Mensagem.NView_Mensagens_Funcionarios.Count = 0 AndAlso _Mensagem.View_Mensagens_Funcionarios.Count > 0) Then
            _Mensagem.NView_Mensagens_Funcionarios = New ObservableCollection(Of View_Mensagens_Funcionarios)(_Mensagem.View_Mensagens_Funcionarios)
        End If
        Tela_Em_Si.DataContext = _Mensagem
        ListBox_Para.ItemsSource = _Controlador.Controlador_Funcionarios.Lista
    End Sub

    Public ReadOnly Property Controlador As Classe_Mensagens
        Get
            Return _Controlador
        End Get
    End Property

    ''' <summary>The message shown (its subject, text and recipients may be set before the screen shows).</summary>
    Public Property Mensagem As View_Mensagens
        Get
            Return _Mensagem
        End Get
        Set(value As View_Mensagens)
            _Mensagem = value
            Tela_Em_Si.DataContext = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Mensagem"))
        End Set
    End Property

    ''' <summary>Shows the text and the recipients of the message; a message read cannot be changed or sent.</summary>
    Private Sub Tela_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Static Carregado As Boolean = False
        If Carregado Then Exit Sub
        Carregado = True
        Carregar_Texto()
        Dim Destinatarios = _Mensagem.NView_Mensagens_Funcionarios.Select(Function(C) C.Ordem_Funcionario).ToList()
        For Each Funcionario As Funcionarios In ListBox_Para.Items
            If Destinatarios.Contains(Funcionario.Ordem) Then ListBox_Para.SelectedItems.Add(Funcionario)
        Next
        If _Somente_Leitura Then
            ListBox_Para.IsEnabled = False
            TextBox_Assunto.IsReadOnly = True
            CheckBox_Urgente.IsEnabled = False
            RichText_Mensagem.IsReadOnly = True
            B_Enviar.Visibility = Visibility.Collapsed
            B_Gravar.Visibility = Visibility.Collapsed
            _Controlador.Alternar_Mensagem_Lida(_Mensagem)
        End If
        TextBox_Assunto.Focus()
    End Sub

    ''' <summary>The message's RTF (else its plain text) in the editor.</summary>
    Private Sub Carregar_Texto()
        RichText_Mensagem.Document = New FlowDocument
        Dim Intervalo As New TextRange(RichText_Mensagem.Document.ContentStart, RichText_Mensagem.Document.ContentEnd)
        If Not String.IsNullOrEmpty(_Mensagem.Texto_RTF) AndAlso _Mensagem.Texto_RTF.TrimStart().StartsWith("{\rtf") Then
            Using Fluxo As New IO.MemoryStream(System.Text.Encoding.Default.GetBytes(_Mensagem.Texto_RTF))
                Intervalo.Load(Fluxo, DataFormats.Rtf)
            End Using
        Else
            Intervalo.Text = If(_Mensagem.Texto, If(_Mensagem.Texto_RTF, ""))
        End If
    End Sub

    ''' <summary>The recipients chosen and the text written go into the message.</summary>
    Private Sub Preparar_Mensagem()
        _Mensagem.Texto_RTF = RichText_Mensagem.Document.ToRTFString
        _Mensagem.Texto = RichText_Mensagem.Document.ToTXTString
        _Mensagem.NView_Mensagens_Funcionarios = New ObservableCollection(Of View_Mensagens_Funcionarios)(
            ListBox_Para.SelectedItems.Cast(Of Funcionarios)().Select(Function(F) New View_Mensagens_Funcionarios With {.Ordem_Funcionario = F.Ordem, .Apelido = F.Apelido}))
    End Sub

    Private Sub B_Enviar_Click(sender As Object, e As RoutedEventArgs) Handles B_Enviar.Click
        Try
            Preparar_Mensagem()
            _Controlador.Enviar_Mensagem(_Mensagem)
            Fechar_Mensagem()
        Catch ex As Exception
            Dialogo.Exibir(Me.Grid_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Enviar)
        End Try
    End Sub

    Private Sub B_Fechar_Click(sender As Object, e As RoutedEventArgs) Handles B_Fechar.Click
        Fechar_Mensagem()
    End Sub

    ''' <summary>Closes the message: undocked, the screen closes; shown over another screen, it leaves it.</summary>
    Private Sub Fechar_Mensagem()
        If Menu_Pai IsNot Nothing Then
            Fechar()
        Else
            Modulo_Animacoes.Ocultar_Tela(Me, 300)
        End If
        RaiseEvent Fechou_Tela()
    End Sub

End Class
