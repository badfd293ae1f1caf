' Lets the user change the numeric code of the tax class being edited in the parent
' Tela_Classes_Impostos. The OK button checks the typed code in order: it must be numeric, greater
' than zero, different from the current code, and not already used by another record, with the
' duplicate check done by the parent's controller. It then asks for confirmation; on "Sim" it
' writes the new code into the controller's Linha, logs before and after, and raises
' Confirmou_Alteracao for the host to handle. Cancel only raises Cancelou_Alteracao. F2 and Escape
' act as shortcuts for the two buttons.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports Enum_Modulo = S9_Classe_Dados.Util.Log.Enum.Modulo
Imports Enum_Telas = S9_Classe_Dados.Util.Log.Enum.Telas
Imports Enum_Acao_INTERMEDIARIO = S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO

Public Class UC_Classes_Impostos_Altera_Codigo
#Region "Objeto de Eventos"
    Public Event Cancelou_Alteracao()
    Public Event Confirmou_Alteracao()
#End Region

#Region "Atributos"
    ''' <summary>
    ''' Parent screen whose Controlador supplies the current record (Linha), the duplicate lookup
    ''' and the operation type used for logging.
    ''' </summary>
    Private _Tela_Pai As Tela_Classes_Impostos
#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Holds the typed new code as text and is the value that every check in B_Ok_Click reads.
    ''' </summary>
    Public Property Codigo_Alterado As String = ""
#End Region

#Region "Construtores"
    Public Sub New(Tela_Pai As Tela_Classes_Impostos)
        InitializeComponent()

        _Tela_Pai = Tela_Pai

        ' Lets the XAML bind to this control's own properties, such as Codigo_Alterado.
        DataContext = Me
    End Sub
#End Region

#Region "Metodos"
    ''' <summary>
    ''' Makes no change itself and leaves closing or restoring to whoever handles the event.
    ''' </summary>
    Private Sub B_Cancelar_Click() Handles B_Cancelar.Click
        RaiseEvent Cancelou_Alteracao()
    End Sub

    ''' <summary>
    ''' Each failed check shows a warning, puts focus and an error message on Novo_Codigo, and
    ''' returns before anything is changed.
    ''' </summary>
    Private Sub B_Ok_Click() Handles B_Ok.Click
        Dim msg As String = ""

        Dim Reg_Alterado As Boolean = False

        ' Rejects a blank or non-numeric field before CLng is reached, so the conversion below
        ' does not fail on text.
        If Not IsNumeric(Codigo_Alterado) Then
            msg = "O campo 'Novo Código' deve ser preenchido."
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", msg, {"OK"}, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Média, Nothing,
                           Nothing,
                           Sub()
                               Novo_Codigo.Focus()
                               Novo_Codigo.Mensagem_Erro = msg
                           End Sub, "", TextAlignment.Center, False, True, False)

            Return
        End If

        Dim codigo As Long = CLng(Codigo_Alterado)

        ' A numeric value of zero or less, such as "0", is treated the same as an empty field.
        If codigo <= 0 Then
            msg = "O campo 'Novo Código' deve ser preenchido."
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", msg, {"OK"}, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Média, Nothing,
                           Nothing,
                           Sub()
                               Novo_Codigo.Focus()
                               Novo_Codigo.Mensagem_Erro = msg
                           End Sub, "", TextAlignment.Center, False, True, False)

            Return
        End If

        ' For example, typing 5 while the record already has code 5 is rejected, because the
        ' change would have no effect.
        If codigo = _Tela_Pai.Controlador.Linha.Codigo Then
            msg = "O código informado não é válido, deve ser diferente do atual."
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", msg, {"OK"}, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Média, Nothing,
                           Nothing,
                           Sub()
                               Novo_Codigo.Focus()
                               Novo_Codigo.Mensagem_Erro = msg
                           End Sub, "", TextAlignment.Center, False, True, False)

            Return
        End If

        ' The controller returns the name of the record that already holds this code; a non-empty
        ' result blocks the change and the name is shown in the message.
        Dim NomeRepetido = _Tela_Pai.Controlador.Busca_Codigo_Repetido(codigo)

        If NomeRepetido <> "" Then
            msg = "O código informado já está em uso pelo registro " + NomeRepetido + "."
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", msg, {"OK"}, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Média, Nothing,
                           Nothing,
                           Sub()
                               Novo_Codigo.Focus()
                               Novo_Codigo.Mensagem_Erro = msg
                           End Sub, "", TextAlignment.Center, False, True, False)

            Return
        End If

        Dim dlg As Dialogo

        ' Confirmation dialog with "Não" as the default button, so accepting it by default makes
        ' no change.
        dlg = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "Esta operação não poderá ser desfeita. Tem certeza que deseja continuar?", {"Sim", "Não"},
                          New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Média, Nothing, B_Ok, False, "", True, False)

        AddHandler dlg.Dialogo_Concluido, Sub(d, args)
                                              ' Choosing "Não" returns at once and leaves the
                                              ' record untouched.
                                              If d.Botao_Selecionado = "Não" Then Return

                                              Dim Controle As Control = B_Ok

                                              ' Keeps the old code as text so it can be logged and
                                              ' restored if validation rejects the new one.
                                              Dim cod_anterior As String = CStr(_Tela_Pai.Controlador.Linha.Codigo)

                                              Try
                                                  ' The new code is set on the record before the event
                                                  ' is raised, so handlers of Confirmou_Alteracao
                                                  ' already see the changed value.
                                                  _Tela_Pai.Controlador.Linha.Codigo = CInt(Codigo_Alterado)

                                                  Dim Msg_Log As String
                                                  Msg_Log = "Vai alterar código da Classe de Impostos - " & cod_anterior & " para " & Codigo_Alterado
                                                  ' Logs against the inclusion screen when the
                                                  ' controller is inserting, and against the
                                                  ' alteration screen otherwise.
                                                  Call Log.Escrever(Enum_Modulo.CADASTROS, If(_Tela_Pai.Controlador.Tipo_Operacao = Enumerador.Tipos_Operacao.inclusao, Enum_Telas.Classes_de_Impostos_Inclusao, Enum_Telas.Classes_de_Impostos_Alteracao), _
                                                                Enum_Acao_INTERMEDIARIO.ALTERACAO, Msg_Log)

                                                  RaiseEvent Confirmou_Alteracao()

                                                  ' This second log entry is written only if no
                                                  ' handler of Confirmou_Alteracao threw an exception.
                                                  Msg_Log = "Alterado código da Classe de Impostos - " & cod_anterior & " para " & Codigo_Alterado
                                                  Call Log.Escrever(Enum_Modulo.CADASTROS, If(_Tela_Pai.Controlador.Tipo_Operacao = Enumerador.Tipos_Operacao.inclusao, Enum_Telas.Classes_de_Impostos_Inclusao, Enum_Telas.Classes_de_Impostos_Alteracao), _
                                                                      Enum_Acao_INTERMEDIARIO.ALTERACAO, Msg_Log)
                                              Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
                                                  ' Only a validation error on the "Código" field
                                                  ' restores the old code and moves focus and the
                                                  ' error message to Novo_Codigo; any other field
                                                  ' error just shows the message and returns focus to
                                                  ' B_Ok.
                                                  If ex.Nome_Campo = "Código" Then
                                                      _Tela_Pai.Controlador.Linha.Codigo = CInt(cod_anterior)
                                                      Controle = Novo_Codigo
                                                      Novo_Codigo.Mensagem_Erro = ex.Message
                                                  End If

                                                  Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Média, Nothing,
                                                                 Controle, Nothing, "", TextAlignment.Center, False, True, False)

                                              Catch ex As Exception
                                                  ' Any other exception is shown as an error with the
                                                  ' exception message, and focus returns to B_Ok.
                                                  Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Média, Nothing,
                                                                  Controle, Nothing, "", TextAlignment.Center, False, True, False)
                                              End Try
                                          End Sub
    End Sub

    ''' <summary>
    ''' F2 acts as OK and Escape as Cancel, each only while its button is enabled; marking the key
    ''' handled stops it from reaching other handlers.
    ''' </summary>
    Private Sub UC_Classes_Impostos_Altera_Codigo_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If (e.Key = Key.F2) Then
            e.Handled = True
            If (B_Ok.IsEnabled) Then B_Ok_Click()
        End If

        If (e.Key = Key.Escape) Then
            e.Handled = True
            If (B_Cancelar.IsEnabled) Then B_Cancelar_Click()
        End If
    End Sub

    Private Sub Novo_Codigo_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Novo_Codigo.PreviewTextInput
        ' Checks only the first typed character and marks the event handled when the helper does
        ' not accept it as an integer key, so the character never reaches the box.
        If Funcoes.Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then e.Handled = True
    End Sub

#Region "Ajuda"
    Private Popup_Ajuda As Ajuda_Alterar_Codigo_ProdServ_Classe_Imposto
    Private Sub B_Ajuda_Alterar_Codigo_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Alterar_Codigo.MouseUp
        ' A new help popup is created only when none exists or the last one is closed, so repeated
        ' clicks do not open several popups.
        If Popup_Ajuda Is Nothing OrElse Popup_Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Popup_Ajuda = New Ajuda_Alterar_Codigo_ProdServ_Classe_Imposto
            Popup_Ajuda.Mostrar(Me, B_Ajuda_Alterar_Codigo, Nothing)
        End If

        ' Moves keyboard focus away from the help icon after it is clicked.
        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub
#End Region
#End Region
End Class
