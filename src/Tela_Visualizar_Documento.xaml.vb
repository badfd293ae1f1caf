' Shows one stored document read-only inside a text-control overlay placed over a placeholder, and
' lets the user save its original bytes or open a print preview. The document is fixed by the
' constructor. On the first Loaded event the overlay is created, its zoom follows the Zoom
' control, and Join_Parte1 is hooked so the content is filled in only once the inner control has
' loaded. Before a modal message is displayed the overlay is hidden, and the message's callback
' (Join_Parte2, 3 or 4) shows it again.
#Region " Imports "

Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports S9_Funcoes.Dialogo
Imports TXTextControl
Imports S9_Classes
Imports System.Drawing.Imaging
Imports System.Drawing

#End Region

Public Class Tela_Visualizar_Documento : Inherits JaltaRioControls.JaltaRioTela_Acoplavel


#Region " Propriedades "

    ''' <summary>
    ''' Holds the Base64 content in Arquivo, the file name and Tipo_Stream; set only by the
    ''' constructor and read by loading and saving.
    ''' </summary>
    Private _Documento_Atual As S9_Classe_Dados.View_Documentos
    Public ReadOnly Property Documento_Atual() As S9_Classe_Dados.View_Documentos
        Get
            Return _Documento_Atual
        End Get
    End Property

    ''' <summary>
    ''' Stays Nothing until the first Loaded event, so the button handlers depend on the screen
    ''' having loaded.
    ''' </summary>
    Private _TXTextControl_Overlay As TextControlOverlay
    Public Property TXTextControl_Overlay() As TextControlOverlay
        Get
            Return _TXTextControl_Overlay
        End Get
        Private Set(ByVal value As TextControlOverlay)
            _TXTextControl_Overlay = value
        End Set
    End Property

#End Region

#Region " Construtores "

    ''' <summary>
    ''' Only stores the document; nothing is decoded or displayed until Loaded fires.
    ''' </summary>
    Public Sub New(ByVal Documento As S9_Classe_Dados.View_Documentos)
        MyBase.New()

        ' Esta chamada é necessária para o designer.
        InitializeComponent()

        ' Adicione quaisquer inicializações depois da chamada InitializeComponent().

        _Documento_Atual = Documento

    End Sub


#End Region

#Region " Métodos "

    Private Sub Tela_Visualizar_Documento_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when a WPF element is re-attached to the visual tree; this guard
        ' keeps a single overlay and a single Join_Parte1 subscription.
        If TXTextControl_Overlay Is Nothing Then
            ' The owning window is found by walking up the visual tree from this screen.
            TXTextControl_Overlay = New TextControlOverlay(Me.Documento_PlaceHolder, JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Window)(Me, Nothing), False)

            AddHandler DirectCast(TXTextControl_Overlay.TextControl, TXTextControl.WPF.TextControl).Loaded, AddressOf Join_Parte1

            Dim Binding_Zoom As New System.Windows.Data.Binding
            Binding_Zoom.Source = Me.Zoom
            Binding_Zoom.Path = New PropertyPath("Value")
            ' One-way, so the Zoom control drives ZoomFactor but zoom changes inside the text
            ' control do not flow back.
            Binding_Zoom.Mode = System.Windows.Data.BindingMode.OneWay
            DirectCast(TXTextControl_Overlay.TextControl, TXTextControl.WPF.TextControl).SetBinding(TXTextControl.WPF.TextControl.ZoomFactorProperty, Binding_Zoom)

            TXTextControl_Overlay.TextControl.EditMode = TXTextControl.EditMode.ReadOnly
        End If
    End Sub


#End Region


    Private Sub B_Detalhes_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Detalhes.Click

    End Sub

    ''' <summary>Opens the document shown in the print preview, as the documents register prints it.</summary>
    Private Sub B_Imprimir_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Imprimir.Click

        With New Tela_Ver_Impressao(TXTextControl_Overlay.TextControl)
            .Configurar(Menu_Pai, Item_Anterior, "Visualizador de Impressão", True)
            .Desacoplar()
        End With

    End Sub

    Private Sub B_Gravar_Arquivo_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles B_Gravar_Arquivo.Click
        ' A Windows Forms dialog, pre-filled with the stored file name.
        Dim LocalSave As New Forms.SaveFileDialog
        LocalSave.FileName = _Documento_Atual.Nome_Arquivo

        'Faz o downlod do arquivo
        If LocalSave.ShowDialog <> Forms.DialogResult.Cancel Then
            If LocalSave.FileName <> String.Empty Then
                Dim stream As FileStream = Nothing
                Try
                    stream = New FileStream(LocalSave.FileName, FileMode.Create)

                    'escreve arquivo
                    Me.TXTextControl_Overlay.HideForm()

                    ' Writes the decoded stored bytes, not what the text control shows, so the
                    ' saved file matches the document as stored whatever format was used to
                    ' display it.
                    stream.Write(Convert.FromBase64String(_Documento_Atual.Arquivo), 0, Convert.FromBase64String(_Documento_Atual.Arquivo).Length)
                    stream.Flush()
                    stream.Close()
                    ' Anchored to the save button; Join_Parte2 re-shows the overlay hidden above
                    ' once the message is closed.
                    Exibir(Me.Tela_Raiz_Visualizar_Documentos, Me.Tela_Em_Si_Visualizar_Documentos, "Atenção", "Arquivo gerado com sucesso.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Media, Nothing, Me.B_Gravar_Arquivo, AddressOf Join_Parte2, "", System.Windows.TextAlignment.Center, False, True, False)

                Catch ex As Exception
                    If stream IsNot Nothing Then stream.Close()
                    Exibir(Me.Tela_Raiz_Visualizar_Documentos, Me.Tela_Em_Si_Visualizar_Documentos, "Atenção", "Não foi possível gerar o arquivo.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Media, Nothing, Me.B_Gravar_Arquivo, AddressOf Join_Parte3, "", System.Windows.TextAlignment.Center, False, True, False)
                End Try
            End If
        End If

    End Sub


#Region " Join "

    Private Sub Join_Parte1(ByVal s As Object, ByVal a As RoutedEventArgs)
        ' Images go through System.Drawing, PDFs through a file on disk, RTF through bytes. Any
        ' other Tipo_Stream is passed straight to Load as its stream type, which relies on its
        ' numeric value being a valid binary stream type of the control.
        If _Documento_Atual.Tipo_Stream = S9_Classe_Dados.Classe_Enumeradores.Tipo_Stream.Imagem Then

            ' Clears any existing content so the inserted image is the only thing shown.
            Me.TXTextControl_Overlay.TextControl.ResetContents()

            ' Left open because Image.FromStream needs its stream for the lifetime of the image.
            Dim ms As MemoryStream = New MemoryStream(Convert.FromBase64String(_Documento_Atual.Arquivo))

            Dim ImagemGravada As System.Drawing.Image
            ImagemGravada = System.Drawing.Image.FromStream(ms)

            Me.TXTextControl_Overlay.Inserir_Imagem(New TXTextControl.Image(ImagemGravada))


        ElseIf _Documento_Atual.Tipo_Stream = S9_Classe_Dados.Classe_Enumeradores.Tipo_Stream.PDF Then
            Try
                ' Only the name part of Nome_Arquivo is kept, so "docs\a.pdf" is written as
                ' StartUpPath\a.pdf.
                Dim nomeArquivo As String = S9_Ambiente.Ambiente.Sistema.StartUpPath & "\" & Path.GetFileName(_Documento_Atual.Nome_Arquivo)
                S9_Classes.Classe_Documentos.Gravar_Documento_Disco(Convert.FromBase64String(_Documento_Atual.Arquivo), nomeArquivo)
                _TXTextControl_Overlay.TextControl.Load(nomeArquivo, TXTextControl.StreamType.AdobePDF)
            Catch ex As Exception
                Me.TXTextControl_Overlay.HideForm()
                ' Shows the exception text, anchored to B_Detalhes; Join_Parte4 re-shows the
                ' overlay hidden just before.
                Exibir(Me.Tela_Raiz_Visualizar_Documentos, Me.Tela_Em_Si_Visualizar_Documentos, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Media, Nothing, Me.B_Detalhes, AddressOf Join_Parte4, "", System.Windows.TextAlignment.Center, False, True, False)
            End Try

        ElseIf _Documento_Atual.Tipo_Stream = S9_Classe_Dados.Classe_Enumeradores.Tipo_Stream.RTF Then

            _TXTextControl_Overlay.TextControl.Load(Convert.FromBase64String(_Documento_Atual.Arquivo), TXTextControl.BinaryStreamType.RichTextFormat)

        Else

            _TXTextControl_Overlay.TextControl.Load(Convert.FromBase64String(_Documento_Atual.Arquivo), _Documento_Atual.Tipo_Stream)

        End If
    End Sub

    ''' <summary>
    ''' Message callbacks; all three only bring back the overlay hidden before the message was
    ''' displayed.
    ''' </summary>
    Private Sub Join_Parte2()
        Me.TXTextControl_Overlay.ShowForm()
    End Sub

    Private Sub Join_Parte3()
        Me.TXTextControl_Overlay.ShowForm()
    End Sub

    Private Sub Join_Parte4()
        Me.TXTextControl_Overlay.ShowForm()
    End Sub


#End Region


    Private Sub Tela_Visualizar_Documento_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles MyBase.KeyDown
        ' Escape is the only key consumed; for every other key Handled is reset so the key keeps
        ' routing.
        e.Handled = True

        Select Case e.Key
            Case Key.Escape
                'fecha a aba
                Me.Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub


End Class
