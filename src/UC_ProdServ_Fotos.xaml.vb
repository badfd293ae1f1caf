' Manages five product photo slots in a WPF user control: position 0 is the main photo and
' positions 1 to 4 are alternates. Each slot's image is a bindable property that raises
' PropertyChanged, and Define_Imagem sets a slot by position and then raises Definiu_Foto. The
' change and delete buttons go through Alteracao_Foto_Solicitada and Apaga_Foto. These ask for
' confirmation through Dialogo when a photo exists, update the parent screen's photo controller,
' optionally write a log entry, and refresh the slot. Slot 0 also drives the parent's header image
' and its default placeholder. Tela_Pai must be assigned before any button is used, because both
' paths dereference it.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class ProductPhotosControl
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Raised by Define_Imagem with the position it received, even when that position is outside 0
    ''' to 4 and no slot was changed.
    ''' </summary>
    Public Event Definiu_Foto(ByVal Indice As Integer)
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Parent screen. It supplies the dialog owners (Tela_Raiz, Tela_Em_Si), the photo controller,
    ''' logging, the header photo and the default-photo placeholder.
    ''' </summary>
    Private _Tela_Pai As Tela_ProdServ

    Public Property Tela_Pai As Tela_ProdServ
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_ProdServ)
            _Tela_Pai = value
        End Set
    End Property

    ''' <summary>
    ''' Typed as Object so the binding receives whatever the photo controller's Foto_Source returns.
    ''' Nothing means the slot is empty.
    ''' </summary>
    Private _ImageSource_Foto_Principal As Object
    Public Property ImageSource_Foto_Principal As Object
        Get
            Return _ImageSource_Foto_Principal
        End Get
        Set(ByVal value As Object)
            _ImageSource_Foto_Principal = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ImageSource_Foto_Principal"))
        End Set
    End Property

    Private _ImageSource_Foto_Alternativa1 As Object
    Public Property ImageSource_Foto_Alternativa1 As Object
        Get
            Return _ImageSource_Foto_Alternativa1
        End Get
        Set(ByVal value As Object)
            _ImageSource_Foto_Alternativa1 = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ImageSource_Foto_Alternativa1"))
        End Set
    End Property

    Private _ImageSource_Foto_Alternativa2 As Object
    Public Property ImageSource_Foto_Alternativa2 As Object
        Get
            Return _ImageSource_Foto_Alternativa2
        End Get
        Set(ByVal value As Object)
            _ImageSource_Foto_Alternativa2 = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ImageSource_Foto_Alternativa2"))
        End Set
    End Property

    Private _ImageSource_Foto_Alternativa3 As Object
    Public Property ImageSource_Foto_Alternativa3 As Object
        Get
            Return _ImageSource_Foto_Alternativa3
        End Get
        Set(ByVal value As Object)
            _ImageSource_Foto_Alternativa3 = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ImageSource_Foto_Alternativa3"))
        End Set
    End Property

    Private _ImageSource_Foto_Alternativa4 As Object
    Public Property ImageSource_Foto_Alternativa4 As Object
        Get
            Return _ImageSource_Foto_Alternativa4
        End Get
        Set(ByVal value As Object)
            _ImageSource_Foto_Alternativa4 = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ImageSource_Foto_Alternativa4"))
        End Set
    End Property

    ''' <summary>
    ''' Maps a position to its slot property. Any value other than 0 to 4 yields Nothing, so it
    ''' looks the same as an empty slot.
    ''' </summary>
    Private Function Retorna_Obj_Imagem(ByVal Posicao As Integer) As Object
        Select Case Posicao
            Case 0

                Return ImageSource_Foto_Principal

            Case 1
                Return ImageSource_Foto_Alternativa1
            Case 2
                Return ImageSource_Foto_Alternativa2
            Case 3
                Return ImageSource_Foto_Alternativa3
            Case 4
                Return ImageSource_Foto_Alternativa4
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Assigns through the property setters so bindings refresh. For example, Define_Imagem(2, img)
    ''' sets ImageSource_Foto_Alternativa2, raises PropertyChanged for that name, and then raises
    ''' Definiu_Foto(2).
    ''' </summary>
    Public Sub Define_Imagem(ByVal Posicao As Integer, ByVal Imagem As Object)
        Select Case Posicao
            Case 0
                ImageSource_Foto_Principal = Imagem
            Case 1
                ImageSource_Foto_Alternativa1 = Imagem
            Case 2
                ImageSource_Foto_Alternativa2 = Imagem
            Case 3
                ImageSource_Foto_Alternativa3 = Imagem
            Case 4
                ImageSource_Foto_Alternativa4 = Imagem
        End Select
        RaiseEvent Definiu_Foto(Posicao)
    End Sub

    ''' <summary>
    ''' Returns the change button for a position and falls back to slot 0's button for out-of-range
    ''' values. The result is passed to Dialogo as the button related to the dialog.
    ''' </summary>
    Private Function Retorna_Botao_Altera_Imagem(ByVal Posicao As Integer) As Button
        Dim Botao As Button = B_Alterar_Foto0
        Select Case Posicao
            Case 0 : Botao = B_Alterar_Foto0
            Case 1 : Botao = B_Alterar_Foto1
            Case 2 : Botao = B_Alterar_Foto2
            Case 3 : Botao = B_Alterar_Foto3
            Case 4 : Botao = B_Alterar_Foto4
        End Select
        Return Botao
    End Function

    ''' <summary>
    ''' Same mapping as Retorna_Botao_Altera_Imagem, but for the delete buttons, also falling back
    ''' to slot 0.
    ''' </summary>
    Private Function Retorna_Botao_Apaga_Imagem(ByVal Posicao As Integer) As Button
        Dim Botao As Button = B_Apagar_Foto0
        Select Case Posicao
            Case 0 : Botao = B_Apagar_Foto0
            Case 1 : Botao = B_Apagar_Foto1
            Case 2 : Botao = B_Apagar_Foto2
            Case 3 : Botao = B_Apagar_Foto3
            Case 4 : Botao = B_Apagar_Foto4
        End Select
        Return Botao
    End Function

    ''' <summary>
    ''' A filled slot needs a "Sim" confirmation before it is replaced, and is then treated as a
    ''' change (Nova_Foto False). An empty slot goes straight to reading a file as a new photo
    ''' (Nova_Foto True).
    ''' </summary>
    Private Sub Alteracao_Foto_Solicitada(ByVal Posicao As Integer)

        B_Alterar_Foto1.Focus()
        If Posicao < 0 Or Posicao > 4 Then Exit Sub

        ' Runs before the slot is inspected, so it happens even if the user later declines or
        ' cancels the file choice.
        Tela_Pai.DChecker.Forcar_Carregar(True)

        Dim Foto As Object = Retorna_Obj_Imagem(Posicao)

        If Foto IsNot Nothing Then
            Dim Dialogo_Alterar As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Alterar", "Deseja realmente alterar essa foto?", {"Sim", "Não"},
                                               {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Media, Nothing, Retorna_Botao_Altera_Imagem(Posicao), False, "", True, False)
            ' The answer is handled in the Dialogo_Concluido handler rather than inline. Only
            ' "Sim" continues, so "Não" or closing the dialog leaves the photo untouched.
            AddHandler Dialogo_Alterar.Dialogo_Concluido,
                Sub(Dados_Dialogo As Dialogo, eventos As Dialogo_Concluido_EventArgs)
                    If Dados_Dialogo.Botao_Selecionado = "Sim" Then
                        Call Alteracao_Foto_Concluida(Posicao, False)
                    End If
                End Sub
        Else
            Alteracao_Foto_Concluida(Posicao, True)
        End If
    End Sub

    ''' <summary>
    ''' Nova_Foto only chooses the log text and log type. Storing and display work the same way for
    ''' both.
    ''' </summary>
    Private Sub Alteracao_Foto_Concluida(ByVal Posicao As Integer, ByVal Nova_Foto As Boolean)
        Dim Mensagem As String = ""
        ' Returns the chosen photo as a Base64 JPEG string. Mensagem is checked afterwards, so a
        ' non-empty message is treated as a failure.
        Dim JPG As String = Funcoes.Arquivos_Fotos.Le_Foto_JPG(250, Mensagem, 800, 600)
        ' A message takes precedence: a warning is shown and nothing is stored. An empty string
        ' with no message ends silently, leaving the slot as it was.
        If Mensagem <> "" Then
            Call Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Retorna_Botao_Altera_Imagem(Posicao), Nothing, "", Windows.TextAlignment.Center, False, True, False)
            Exit Sub
        ElseIf JPG = "" Then
            Exit Sub
        End If
        ' Convert.FromBase64String throws FormatException if JPG is not valid Base64.
        Dim Imagem() As Byte = Convert.FromBase64String(JPG)
        ' The raw bytes go into the controller first. The value shown is then read back from
        ' Foto_Source, so the screen displays what the controller exposes rather than the bytes
        ' themselves.
        Tela_Pai.Controlador_Produtos.Controlador_Fotos.Foto_Source(Posicao) = Imagem
        ' Logging happens only when the current branch has detailed logging enabled.
        If Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado Then
            If Nova_Foto = True Then
                Call Tela_Pai.Grava_Log("Adicionou foto. Posição " & CStr(Posicao), Funcoes_Util_Dados.Tipo_Log.Adicionar)
            Else
                Call Tela_Pai.Grava_Log("Alterou foto. Posição " & CStr(Posicao), Funcoes_Util_Dados.Tipo_Log.Alterar)
            End If
        End If

        Dim Foto As Object = Tela_Pai.Controlador_Produtos.Controlador_Fotos.Foto_Source(Posicao)
        ' Nothing coming back from the controller means the bytes did not yield a displayable
        ' photo, so the "Arquivo não carregado." error is shown instead.
        If Foto IsNot Nothing Then
            Define_Imagem(Posicao, Foto)
            ' The main photo is mirrored into the parent's header, and the default placeholder is
            ' hidden while a photo exists.
            If Posicao = 0 Then
                Tela_Pai.Foto_Cabecalho.Imagem = Foto
                If Foto Is Nothing Then
                    Tela_Pai.Foto_Padrao.Visibility = Windows.Visibility.Visible
                Else
                    Tela_Pai.Foto_Padrao.Visibility = Windows.Visibility.Collapsed
                End If
            End If
        Else
            Call Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Erro", "Arquivo não carregado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Retorna_Botao_Altera_Imagem(Posicao), Nothing, "", Windows.TextAlignment.Center, False, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Deleting an empty slot only shows an informational dialog. A filled slot needs confirmation,
    ''' and everything after that runs in the dialog's completion handler.
    ''' </summary>
    Private Sub Apaga_Foto(Posicao As Integer)

        If Posicao < 0 Or Posicao > 4 Then Exit Sub

        ' Runs before the emptiness check, so it also happens when there is nothing to delete.
        Tela_Pai.DChecker.Forcar_Carregar(True)

        Dim Foto As Object = Retorna_Obj_Imagem(Posicao)

        If Foto Is Nothing Then
            Dim Dialogo_Nao_Existe As New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Remover", "Não existe foto gravada.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Retorna_Botao_Apaga_Imagem(Posicao), False, "", True, False)
            Dialogo_Nao_Existe.Name = "Apagar_Foto_Erro"
            Exit Sub
        End If

        Dim Dialogo_Confirmacao As New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover essa foto?",
                                               {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                               False, "Não", Tamanhos_Dialogo_Modal.Media, Posicao, Retorna_Botao_Apaga_Imagem(Posicao), False, "", True, False)
        ' The dialog names distinguish the error dialog from the confirmation dialog.
        Dialogo_Confirmacao.Name = "Apagar_Foto_Confirmacao"

        AddHandler Dialogo_Confirmacao.Dialogo_Concluido,
            Sub(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs)
                ' Only "Não" is tested, so any other completion result proceeds with the deletion.
                If Dialogo.Botao_Selecionado = "Não" Then Exit Sub
                ' Clears the controller's Foto entry, not Foto_Source, then clears the displayed
                ' slot through Define_Imagem.
                Tela_Pai.Controlador_Produtos.Controlador_Fotos.Foto(Posicao) = Nothing
                If Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado Then
                    Call Tela_Pai.Grava_Log("Apagou foto. Posição " & CStr(Posicao), Funcoes_Util_Dados.Tipo_Log.Excluir)
                End If
                Define_Imagem(Posicao, Nothing)
                ' Moves focus to the same slot's change button.
                Retorna_Botao_Altera_Imagem(Posicao).Focus()
                ' For the main photo, the header image is cleared and the default placeholder is
                ' shown again.
                If Posicao = 0 Then
                    Tela_Pai.Foto_Cabecalho.Imagem = Nothing
                    Tela_Pai.Foto_Padrao.Visibility = Windows.Visibility.Visible
                End If
            End Sub

    End Sub

    ''' <summary>
    ''' WPF can raise Loaded more than once, for example when the control is re-attached to the
    ''' tree. Ja_Carregou limits the initial focus to the first load.
    ''' </summary>
    Private Sub UC_ProdServ_Fotos_Loaded(ByVal sender As Object, ByVal e As Windows.RoutedEventArgs) Handles Me.Loaded
        If Ja_Carregou Then Exit Sub
        Ja_Carregou = True
        B_Alterar_Foto1.Focus()
    End Sub

    ''' <summary>
    ''' Each help popup is kept so a click opens a new one only when none exists or the previous one
    ''' reports Window_fechada. This stops repeated clicks from stacking popups.
    ''' </summary>
    Private Popup_Ajuda_Fotos_ProdServ As Ajuda_Fotos_ProdServ
    Private Popup_Ajuda_Fotos As Ajuda_Fotos
    Private Ja_Carregou As Boolean

    Private Sub B_Ajuda_Fotos_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Fotos.MouseUp
        If Me.Popup_Ajuda_Fotos_ProdServ Is Nothing OrElse Popup_Ajuda_Fotos_ProdServ.Situacao = JaltaRioPopup_Situacao.Window_fechada Then
            Popup_Ajuda_Fotos_ProdServ = New Ajuda_Fotos_ProdServ
            Popup_Ajuda_Fotos_ProdServ.Mostrar(Me, B_Ajuda_Fotos, Nothing)
        End If
    End Sub

    Private Sub B_Ajuda_Fotos_Explicacao_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Fotos_Explicacao.MouseUp
        If Me.Popup_Ajuda_Fotos Is Nothing OrElse Popup_Ajuda_Fotos.Situacao = JaltaRioPopup_Situacao.Window_fechada Then
            Popup_Ajuda_Fotos = New Ajuda_Fotos
            Popup_Ajuda_Fotos.Mostrar(Me, B_Ajuda_Fotos_Explicacao, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Each change and delete button handler passes its fixed slot position, 0 to 4.
    ''' </summary>
    Private Sub B_Alterar_Foto0_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Alterar_Foto0.Click
        Call Alteracao_Foto_Solicitada(0)
    End Sub

    Private Sub B_Alterar_Foto1_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Alterar_Foto1.Click
        Call Alteracao_Foto_Solicitada(1)
    End Sub

    Private Sub B_Alterar_Foto2_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Alterar_Foto2.Click
        Call Alteracao_Foto_Solicitada(2)
    End Sub

    Private Sub B_Alterar_Foto3_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Alterar_Foto3.Click
        Call Alteracao_Foto_Solicitada(3)
    End Sub

    Private Sub B_Alterar_Foto4_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Alterar_Foto4.Click
        Call Alteracao_Foto_Solicitada(4)
    End Sub

    Private Sub B_Apagar_Foto0_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Apagar_Foto0.Click
        Call Apaga_Foto(0)
    End Sub

    Private Sub B_Apagar_Foto1_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Apagar_Foto1.Click
        Call Apaga_Foto(1)
    End Sub
    Private Sub B_Apagar_Foto2_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Apagar_Foto2.Click
        Call Apaga_Foto(2)
    End Sub
    Private Sub B_Apagar_Foto3_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Apagar_Foto3.Click
        Call Apaga_Foto(3)
    End Sub
    Private Sub B_Apagar_Foto4_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Apagar_Foto4.Click
        Call Apaga_Foto(4)
    End Sub

    ''' <summary>
    ''' Each delete button is enabled only while its image control holds an image. The handlers
    ''' below repeat this for slots 2, 3, 4 and the main photo.
    ''' </summary>
    Private Sub Imagem_Alternativa1_ImagemChanged() Handles Imagem_Alternativa1.ImagemChanged
        B_Apagar_Foto1.IsEnabled = Imagem_Alternativa1.Imagem IsNot Nothing
    End Sub
    Private Sub Imagem_Alternativa2_ImagemChanged() Handles Imagem_Alternativa2.ImagemChanged
        B_Apagar_Foto2.IsEnabled = Imagem_Alternativa2.Imagem IsNot Nothing
    End Sub
    Private Sub Imagem_Alternativa3_ImagemChanged() Handles Imagem_Alternativa3.ImagemChanged
        B_Apagar_Foto3.IsEnabled = Imagem_Alternativa3.Imagem IsNot Nothing
    End Sub
    Private Sub Imagem_Alternativa4_ImagemChanged() Handles Imagem_Alternativa4.ImagemChanged
        B_Apagar_Foto4.IsEnabled = Imagem_Alternativa4.Imagem IsNot Nothing
    End Sub
    Private Sub Imagem_Principal_ImagemChanged() Handles Imagem_Principal.ImagemChanged
        B_Apagar_Foto0.IsEnabled = Imagem_Principal.Imagem IsNot Nothing
    End Sub
End Class
