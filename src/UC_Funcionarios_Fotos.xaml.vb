' A WPF user control that manages five photo slots for the record shown on its parent screen:
' position 0 is the main photo and positions 1 to 4 are alternates, each with its own image
' control, change button and delete button picked by position. To change a photo, Altera_Foto
' forces the parent's DChecker dirty and asks for confirmation when the slot already holds an
' image; Continua_Alterando_Foto then reads a JPG, passes it to the parent's Controlador, logs
' when the branch wants detailed logs, and displays the bytes the controller returns. Deleting
' follows the same confirm, controller, log and clear order. For position 0, both paths also
' update the parent's header photo and its default placeholder. The change and delete paths
' dereference Tela_Pai throughout, so it must be set before any of those buttons is clicked.
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class UC_Funcionarios_Fotos

#Region "Instância Classe"

    ''' <summary>
    ''' Parent screen that supplies the dialog hosts, dirty checker, controller, log writer and
    ''' header photo used by every change and delete path.
    ''' </summary>
    Private _Tela_Pai As Tela_Funcionarios
    Public Property Tela_Pai() As Tela_Funcionarios
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal Value As Tela_Funcionarios)
            _Tela_Pai = Value
        End Set
    End Property

#End Region

#Region "Funções e sub-rotinas"


    '---------------------------------------------
    'Retorna o objeto imagem baseado na posição
    '---------------------------------------------
    Private Function Retorna_Obj_Imagem(ByVal Posicao As Integer) As JaltaRioControls.JaltaRioImage

        ' Positions 0 to 4 map to the five image controls; any other value falls through to
        ' Nothing, which is why callers check the range before dereferencing the result.
        Select Case Posicao

            Case 0
                Return Me.Imagem_Principal
            Case 1
                Return Me.Imagem_Alternativa1
            Case 2
                Return Me.Imagem_Alternativa2
            Case 3
                Return Me.Imagem_Alternativa3
            Case 4
                Return Me.Imagem_Alternativa4
        End Select

        Return Nothing


    End Function

    '---------------------------------------------
    'Retorna o obj botão altera imagem baseado na posição
    '---------------------------------------------
    Private Function Retorna_Botao_Altera_Imagem(ByVal Posicao As Integer) As Controls.Button

        ' Starts with button 0 so an out-of-range position falls back to it instead of Nothing;
        ' for example, Posicao 7 matches no Case and returns B_Alterar_Foto0.
        Dim retorno As Controls.Button = Me.B_Alterar_Foto0

        Select Case Posicao

            Case 1
                retorno = Me.B_Alterar_Foto1
            Case 2
                retorno = Me.B_Alterar_Foto2
            Case 3
                retorno = Me.B_Alterar_Foto3
            Case 4
                retorno = Me.B_Alterar_Foto4
        End Select


        Return retorno

    End Function

    '---------------------------------------------
    'Retorna o obj botão apaga imagem baseado na posição
    '---------------------------------------------
    Private Function Retorna_Botao_Apaga_Imagem(ByVal Posicao As Integer) As Controls.Button

        ' Same fallback as the change-button lookup: unmatched positions return B_Apagar_Foto0.
        Dim retorno As Controls.Button = Me.B_Apagar_Foto0

        Select Case Posicao

            Case 1
                retorno = Me.B_Apagar_Foto1
            Case 2
                retorno = Me.B_Apagar_Foto2
            Case 3
                retorno = Me.B_Apagar_Foto3
            Case 4
                retorno = Me.B_Apagar_Foto4
        End Select

        Return retorno

    End Function

    '---------------------------------------------
    'Altera a imagem principal do objeto e grava TODOS
    'os dados caso necessário
    '---------------------------------------------
    Private Sub Altera_Foto(ByVal Posicao As Integer)

        ' Guard needed because Retorna_Obj_Imagem returns Nothing outside 0 to 4, and the next
        ' lines read .Imagem from its result.
        If Posicao < 0 Or Posicao > 4 Then Exit Sub

        Dim Imagem_A_Alterar As JaltaRioControls.JaltaRioImage = Retorna_Obj_Imagem(Posicao)
        'Podemos pular todo esta parte de verificar pois ao abrir o File dialog
        'chamamos automaticamente o Changed event mesmo que o arquivo selecionado
        'seja igual
        'Forçamos o to dirty
        Me.Tela_Pai.DChecker.Forcar_Carregar(True)

        'Verifica se já existe imagem
        If IsNothing(Imagem_A_Alterar.Imagem) = False Then
            'Pergunta se deseja realmente alterar
            Dim Dial As New Dialogo(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Alterar", "Deseja realmente alterar essa foto?", {"Sim", "Não"},
                                    Tamanho:=Tamanhos_Dialogo_Modal.Media,
                                    Botoes_Estilos:={"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                    Botao_Default:="Não",
                                    Prender_Busca:=False,
                                    Botao_Relativo:=Me.Retorna_Botao_Altera_Imagem(Posicao))
            ' The dialog is not awaited, so Altera_Foto returns before the user answers and the
            ' rest of the work runs inside this Dialogo_Concluido handler.
            AddHandler Dial.Dialogo_Concluido, Sub(Dados_Dialogo, eventos)
                                                   ' Only "Não" cancels; any other selected button
                                                   ' continues with Nova_Foto False, so the log records
                                                   ' a replacement rather than an addition.
                                                   If Dados_Dialogo.Botao_Selecionado = "Não" Then Exit Sub
                                                   Continua_Alterando_Foto(Posicao, False)
                                               End Sub
        Else
            ' An empty slot needs no confirmation, and True makes the log record an added photo.
            Continua_Alterando_Foto(Posicao, True)
        End If
    End Sub

    Private Sub Continua_Alterando_Foto(ByVal Posicao As Integer, Nova_Foto As Boolean)

        Dim Mensagem_Erro As String = ""
        ' Mensagem_Erro is checked right after this call, so any error text stops the flow before
        ' the returned path is used or the controller is touched.
        Dim Arquivo As String = Funcoes.Arquivos_Fotos.Le_Foto_JPG(80, Mensagem_Erro, 260, 360)
        If Mensagem_Erro <> "" Then 'Se existiu erro, exibe
            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Erro", Mensagem_Erro, Botao_Relativo:=Me.Retorna_Botao_Altera_Imagem(Posicao))
            Exit Sub
        End If

        ' An empty path with no error ends quietly: nothing is sent to the controller, logged or
        ' displayed.
        If Arquivo = "" Then Exit Sub

        Dim Imagem_A_Alterar As JaltaRioControls.JaltaRioImage

        'Pede para o controlador alterar a foto.
        Me.Tela_Pai.Controlador.Altera_Foto(Posicao, Arquivo)

        'Se a filial está com log detalhado grava o log de alteração
        If Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado Then

            ' Nova_Foto picks both the log text and its type: an added photo logs as
            ' Alteracao_Via_Tela and a replaced one as Registro_Alterado.
            If Nova_Foto = True Then

                Me.Tela_Pai.Grava_Log("Adicionou foto. Posição " & Posicao, Tipo_Log.Alteracao_Via_Tela)

            Else

                Me.Tela_Pai.Grava_Log("Alterou foto. Posição " & Posicao, Tipo_Log.Registro_Alterado)

            End If

        End If

        'exibe para o usuário a imagem carregada
        Imagem_A_Alterar = Retorna_Obj_Imagem(Posicao)

        'Retorna bytes de imagem, e passa para o imagesource
        Dim Bytes_Imagem() As Byte = Me.Tela_Pai.Controlador.Retorna_Foto(Posicao, 0)


        'passa o focus
        Me.Retorna_Botao_Altera_Imagem(Posicao).Focus()

        ' The display comes from the bytes the controller returns, not from the chosen file, so
        ' the slot shows what the controller now holds; by this point the controller has already
        ' received the file and any log has already been written.
        If Bytes_Imagem.Length > 0 Then

            ' ImageSourceConverter builds an ImageSource straight from the byte array.
            Imagem_A_Alterar.Imagem = New ImageSourceConverter().ConvertFrom(Bytes_Imagem)

            'Se posição zero, muda a foto para o que foi alterada
            If Posicao = 0 Then
                ' A separate conversion produces its own ImageSource for the parent's header, and
                ' hiding Foto_Padrao keeps the placeholder from showing alongside the real main
                ' photo.
                Me.Tela_Pai.Foto_Cabecalho.Imagem = New ImageSourceConverter().ConvertFrom(Bytes_Imagem)
                'Oculta a foto padrão.
                Me.Tela_Pai.Foto_Padrao.Visibility = Visibility.Hidden
            End If

        Else
            ' Reached when the controller returns an empty array; the slot keeps its previous
            ' image.
            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Erro", "Arquivo não carregado.", Botao_Relativo:=Me.Retorna_Botao_Altera_Imagem(Posicao))
        End If

    End Sub

    '---------------------------------------------
    'Diálogo de Seguranca para a foto
    '---------------------------------------------
    Private Sub Apaga_Foto(ByVal Posicao As Integer)

        ' Same range guard as in Altera_Foto, since the image lookup below returns Nothing outside
        ' 0 to 4.
        If Posicao < 0 Or Posicao > 4 Then Exit Sub

        Dim Imagem_A_Alterar As JaltaRioControls.JaltaRioImage = Retorna_Obj_Imagem(Posicao)

        ' An empty slot only shows a notice and returns before the dirty flag is forced.
        If IsNothing(Imagem_A_Alterar.Imagem) = True Then
            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Remover", "Não existe foto gravada.", Botao_Relativo:=Me.Retorna_Botao_Apaga_Imagem(Posicao))
            Exit Sub
        End If

        ' The dirty flag is forced before the user answers, so it stays forced even when the
        ' answer is "Não".
        Me.Tela_Pai.DChecker.Forcar_Carregar(True)
        Dim Dial As New Dialogo(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente apagar essa foto?", {"Sim", "Não"},
                           Tamanho:=Tamanhos_Dialogo_Modal.Media,
                           Botoes_Estilos:={"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                           Botao_Default:="Não",
                           Botao_Relativo:=Me.Retorna_Botao_Apaga_Imagem(Posicao),
                           Prender_Busca:=False,
                           Parametro:=Posicao)
        Dial.Name = "Apagar_Foto_Confirmacao"
        ' Inside this lambda, the parameter Dialogo hides the Dialogo class name; the handler
        ' captures Posicao and Imagem_A_Alterar from the enclosing call.
        AddHandler Dial.Dialogo_Concluido, Sub(Dialogo, e)
                                               If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

                                               'pede para o controlador remover a foto
                                               Me.Tela_Pai.Controlador.Remove_Foto(Posicao)

                                               'Se posição zero, remove a foto do cabeçalho
                                               If Posicao = 0 Then
                                                   ' Mirrors the change path: removing the main photo
                                                   ' clears the header and brings the default
                                                   ' placeholder back.
                                                   Me.Tela_Pai.Foto_Cabecalho.Imagem = Nothing
                                                   'Exibe a foto padrão.
                                                   Me.Tela_Pai.Foto_Padrao.Visibility = Visibility.Visible
                                               End If

                                               Me.Retorna_Botao_Altera_Imagem(Posicao).Focus()

                                               'Se a filial está com log detalhado grava o log de remoção
                                               If Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado Then

                                                   Me.Tela_Pai.Grava_Log("Apagou foto. Posição " & Posicao, Tipo_Log.Exclusao_Via_Tela)

                                               End If

                                               ' The slot image is cleared last, after the
                                               ' controller, header, focus and log steps have all
                                               ' run.
                                               Imagem_A_Alterar.Imagem = Nothing


                                           End Sub
    End Sub

#End Region

#Region "Eventos"

    ''' <summary>
    ''' Each click handler only forwards its fixed slot position; the checks and dialogs live in
    ''' Altera_Foto and Apaga_Foto.
    ''' </summary>
    Private Sub B_Alterar_Foto0_Click(sender As Object, e As RoutedEventArgs) Handles B_Alterar_Foto0.Click
        Altera_Foto(0)
    End Sub

    Private Sub B_Alterar_Foto1_Click(sender As Object, e As RoutedEventArgs) Handles B_Alterar_Foto1.Click
        Altera_Foto(1)
    End Sub

    Private Sub B_Alterar_Foto2_Click(sender As Object, e As RoutedEventArgs) Handles B_Alterar_Foto2.Click
        Altera_Foto(2)
    End Sub

    Private Sub B_Alterar_Foto3_Click(sender As Object, e As RoutedEventArgs) Handles B_Alterar_Foto3.Click
        Altera_Foto(3)
    End Sub

    Private Sub B_Alterar_Foto4_Click(sender As Object, e As RoutedEventArgs) Handles B_Alterar_Foto4.Click
        Altera_Foto(4)
    End Sub

    ''' <summary>
    ''' Delete handlers follow the same pattern, mapping each button to its position in Apaga_Foto.
    ''' </summary>
    Private Sub B_Apagar_Foto0_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Foto0.Click
        Apaga_Foto(0)
    End Sub

    Private Sub B_Apagar_Foto1_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Foto1.Click
        Apaga_Foto(1)
    End Sub

    Private Sub B_Apagar_Foto2_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Foto2.Click
        Apaga_Foto(2)
    End Sub

    Private Sub B_Apagar_Foto3_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Foto3.Click
        Apaga_Foto(3)
    End Sub

    Private Sub B_Apagar_Foto4_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Foto4.Click
        Apaga_Foto(4)
    End Sub

    '----------------------------------------------
    'Mostra um ajuda sobre o recurso de fotos adicionais
    '----------------------------------------------
    Dim dlu As Ajuda_Fotos_Adicionais_Funcionarios
    Private Sub B_Ajuda_Fotos_Adicionais_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Fotos_Adicionais.MouseUp

        ' Keeps a single help popup: a new one is created only when none exists yet or the
        ' previous one has reached the Fechado state.
        If dlu Is Nothing OrElse dlu.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            'Mostra a Dlu
            dlu = New Ajuda_Fotos_Adicionais_Funcionarios
            ' The popup is shown against this control and anchored to the help button.
            dlu.Mostrar(Me, Me.B_Ajuda_Fotos_Adicionais)
        End If
    End Sub

    'Para cada imagem, quando a imagem mudar, visibilidade do botão
    Private Sub Imagem_Alternativa1_ImagemChanged() Handles Imagem_Alternativa1.ImagemChanged
        ' Enables the delete button only while its slot holds an image, re-evaluated each time
        ' ImagemChanged fires.
        Me.B_Apagar_Foto1.IsEnabled = (Not Me.Imagem_Alternativa1.Imagem Is Nothing)
    End Sub

    Private Sub Imagem_Alternativa2_ImagemChanged() Handles Imagem_Alternativa2.ImagemChanged
        Me.B_Apagar_Foto2.IsEnabled = (Not Me.Imagem_Alternativa2.Imagem Is Nothing)
    End Sub

    Private Sub Imagem_Alternativa3_ImagemChanged() Handles Imagem_Alternativa3.ImagemChanged
        Me.B_Apagar_Foto3.IsEnabled = (Not Me.Imagem_Alternativa3.Imagem Is Nothing)
    End Sub

    Private Sub Imagem_Alternativa4_ImagemChanged() Handles Imagem_Alternativa4.ImagemChanged
        Me.B_Apagar_Foto4.IsEnabled = (Not Me.Imagem_Alternativa4.Imagem Is Nothing)
    End Sub

    ''' <summary>
    ''' Same rule for the main photo slot and its delete button.
    ''' </summary>
    Private Sub Imagem_Principal_ImagemChanged() Handles Imagem_Principal.ImagemChanged
        Me.B_Apagar_Foto0.IsEnabled = (Not Me.Imagem_Principal.Imagem Is Nothing)
    End Sub

#End Region

End Class
