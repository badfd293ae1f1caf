' Gates saving and deleting documents on this outgoing-movement screen by the current employee's
' sales permissions, taken from the movement controller supplied to the constructor. Each
' validation override builds a refusal message naming the user and passes it to the permission
' check. On refusal it hides the text-editor overlay, shows a small modal warning, and returns
' False; the dialog's callback shows the overlay again.
Imports S9_Classes
Imports S9_Funcoes
Public Class Tela_Documentos_Cadastro_Tela_Saida
    Inherits DocumentRegistrationScreen

    Private Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida

#Region "Construtores e Destrutores"

    Public Sub New(ByVal Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida)
        MyBase.New()

        Me.Controlador_Movimento = Controlador_Movimento
    End Sub

#End Region

#Region "Validações"

    Protected Overrides Function Validar_Gravacao(ByVal Novo As Boolean) As Boolean
        Dim msg As String

        ' Only new documents are checked; saving an existing document always passes here.
        If Novo Then
            msg = "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para gravar documentos."

            If Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_GRAVAR_DOCS(msg) = False Then
                ' The overlay is hidden so it does not sit over the modal dialog.
                TXTextControl_Overlay.HideForm()

                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Gravar,
                                    Sub() TXTextControl_Overlay.ShowForm(), "", System.Windows.TextAlignment.Center, False, True, False)
                Return False
            End If
        End If

        Validar_Gravacao = True
    End Function

    Protected Overrides Function Validar_Apagar() As Boolean
        Dim msg As String

        msg = "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para apagar documentos."

        ' Unlike saving, deletion is checked on every call.
        If Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_APAGAR_DOCS(msg) = False Then
            TXTextControl_Overlay.HideForm()

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Gravar,
                                   Sub() TXTextControl_Overlay.ShowForm(), "", System.Windows.TextAlignment.Center, False, True, False)
            Return False
        End If

        Return True
    End Function

#End Region

End Class
