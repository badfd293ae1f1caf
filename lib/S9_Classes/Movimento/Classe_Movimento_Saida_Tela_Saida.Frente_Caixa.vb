Imports S9_Ambiente

''' <summary>The checkout's save steps of a sale: the consumer's CPF, the offline base, the pre-sale and the sale held open.</summary>
Partial Public Class Classe_Movimento_Saida_Tela_Saida

    ''' <summary>Whether the consumer's CPF/CNPJ on the note (NFCE_Cupom_Documento_Cliente) changed since the sale was read or written.</summary>
    Public Function Houve_Alteracao_CPF_Nota() As Boolean
        If Linha Is Nothing Then Return False
        Return Not String.Equals(If(Linha.NFCE_Cupom_Documento_Cliente, "").Trim(), If(Linha_Original.NFCE_Cupom_Documento_Cliente, "").Trim())
    End Function

    ''' <summary>
    ''' On the offline base, marks the written sale as changed offline (Alteracoes_Offline) and writes it again, so that
    ''' the sync of the pending rows sends it to the main base.
    ''' </summary>
    Public Sub Gravar_Linhas_Base_Offline()
        If Not Ambiente.Banco_Dados.Base_OffLine OrElse Linha Is Nothing OrElse Linha.Ordem = 0 Then Exit Sub
        Linha.Alteracoes_Offline = True
        Gravar()
    End Sub

    Private _Controlador_Pre_Venda As Classe_Movimento_Pre_Venda

    ''' <summary>The pre-sale steps of the save when the sale's operation is a pre-sale; Nothing otherwise.</summary>
    Public ReadOnly Property Controlador_Pre_Venda As Classe_Movimento_Pre_Venda
        Get
            If Linha Is Nothing OrElse Controlador_Operacoes.Linha Is Nothing OrElse Not String.Equals(Controlador_Operacoes.Linha.Tipo, CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Pre_Venda))) Then Return Nothing
            If _Controlador_Pre_Venda Is Nothing Then _Controlador_Pre_Venda = New Classe_Movimento_Pre_Venda(Me)
            Return _Controlador_Pre_Venda
        End Get
    End Property

    ''' <summary>The notice shown to another checkout that opens the sale while it is held here.</summary>
    Public Property Mensagem_Movimento_Aberto As String = ""

    ''' <summary>
    ''' Holds the written sale for the current employee while it is saved (Classe_Movimento_Checkout.Tomar_Movimento),
    ''' so that the sync and the other checkouts leave it, and keeps the notice of who holds it.
    ''' </summary>
    Public Sub Atribui_Message_Movimento_Aberto()
        If Linha Is Nothing OrElse Linha.Ordem = 0 Then Exit Sub
        Controlador_Checkout.Tomar_Movimento(Linha.Ordem)
        Dim Usuario = Ambiente.Usuario_Atual.Instancia
        Mensagem_Movimento_Aberto = Entrada_Saida & " Seq.: " & Linha.Sequencia & " aberta por " & If(Usuario Is Nothing, "outro funcionário", CStr(Usuario.Apelido)) & "."
    End Sub

End Class
