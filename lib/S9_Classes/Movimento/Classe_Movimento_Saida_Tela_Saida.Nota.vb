Imports System.Threading.Tasks
Imports S9_Classe_Dados
Imports Identificacao_Documento = S9_Ambiente.Enumerador.Movimento.Identificacao_Documento

''' <summary>
''' The steps of the sale's note that the note sending of the receipt without movement asks the sale for, over its note
''' controller (Controlador_Movimento_NFe): generate it (NF-e, or NFC-e), check it, total its taxes, read how its
''' sending went (the send screen sends it), e-mail it and print its DANFE, and replicate the note's freight over the
''' items. A step that fails tells the screen why (NFe_Ocorreu_Erro) and answers False.
''' </summary>
Partial Public Class Classe_Movimento_Saida_Tela_Saida

    Private _Identificacao_Nota As Identificacao_Documento = Identificacao_Documento.NFe
    Private _Controle_Nota As Classe_Controle_Nota

    ''' <summary>The sale's record (Linha.Ordem), as the logs name it.</summary>
    Public ReadOnly Property Identificacao_Do_Registro As Integer
        Get
            Return If(Linha Is Nothing, 0, Linha.Ordem)
        End Get
    End Property

    ''' <summary>The note generated last (NFe_Gerar): its number and its addressee's document.</summary>
    Public ReadOnly Property CONTROLE_NOTA As Classe_Controle_Nota
        Get
            If _Controle_Nota Is Nothing Then _Controle_Nota = New Classe_Controle_Nota
            Return _Controle_Nota
        End Get
    End Property

    Private Function Passo_Nota(Passo As Action) As Boolean
        Try
            Passo()
            Return True
        Catch ex As Exception
            Informar_Erro_NFe(If(TypeOf ex Is AggregateException, ex.InnerException, ex))
            Return False
        End Try
    End Function

    ''' <summary>Generates the sale's note from the sale (an NFC-e, model 65, with NFCe), as the send screen does.</summary>
    Public Function NFe_Gerar(Optional NFCe As Boolean = False) As Boolean
        _Identificacao_Nota = If(NFCe, Identificacao_Documento.NFCe, Identificacao_Documento.NFe)
        Return Passo_Nota(Sub()
                              Controlador_Movimento_NFe.Gerar_NFe_Movimento(_Identificacao_Nota)
                              Dim Cliente = Controlador_Cli_For.Linha
                              _Controle_Nota = New Classe_Controle_Nota
                              _Controle_Nota.Itens_Documento.Documento_DT.Numero_Movimento = Controlador_Movimento_NFe.Linha.Numero
                              If Cliente IsNot Nothing Then _Controle_Nota.Documento_Destinatario.CPF_CNPJ = If(String.IsNullOrEmpty(Cliente.CNPJ), If(Cliente.CPF, ""), Cliente.CNPJ)
                          End Sub)
    End Function

    ''' <summary>Checks the note generated: the sale's items (each refusal with why) and the note's XML.</summary>
    Public Function NFe_Validar() As Boolean
        Return Passo_Nota(Sub()
                              Dim Erros = Controlador_Itens.Validar_Itens()
                              If Erros.Count > 0 Then
                                  Throw New InvalidOperationException(String.Join(vbCrLf, Erros.Select(Function(E) E.Key.Linha_Banco_Dados.Codigo & ": " & E.Value.Message)))
                              End If
                              If Controlador_Movimento_NFe.Linha Is Nothing OrElse String.IsNullOrEmpty(Controlador_Movimento_NFe.Linha.XML_NFe) Then
                                  Throw New InvalidOperationException("A nota não foi gerada.")
                              End If
                          End Sub)
    End Function

    ''' <summary>Totals the items' taxes into the sale (Calcula_Campos_Totalizadores).</summary>
    Public Function Calcular_Impostos() As Boolean
        Return Passo_Nota(Sub() Calcula_Campos_Totalizadores(Nothing))
    End Function

    Private Function Nota_Autorizada() As Boolean
        Return Controlador_Movimento_NFe.Acha1(Linha.Ordem, _Identificacao_Nota) AndAlso Not String.IsNullOrEmpty(Controlador_Movimento_NFe.Linha.Protocolo_Autorizacao)
    End Function

    ''' <summary>
    ''' How the sending made on the send screen went: True when the SEFAZ authorised the note, the sale's accounts then
    ''' naming it (Atualiza_Nota_Financeiro); otherwise why not.
    ''' </summary>
    Public Function NFe_Processar_Envio() As Boolean
        Return Passo_Nota(Sub()
                              If Not Nota_Autorizada() Then
                                  Dim Motivo = If(Controlador_Movimento_NFe.Linha Is Nothing, "", Controlador_Movimento_NFe.Linha.Mensagem_Retorno)
                                  Throw New InvalidOperationException("A nota não foi autorizada." & If(String.IsNullOrEmpty(Motivo), "", " " & Motivo))
                              End If
                              Atualiza_Nota_Financeiro().Wait()
                          End Sub)
    End Function

    ''' <summary>E-mails the authorised note to the customer's contacts with the e-mail settings, as the e-mail panel sends it.</summary>
    Public Function NFe_Processar_Envio_Email() As Boolean
        Return Passo_Nota(Sub()
                              If Not Nota_Autorizada() Then Throw New InvalidOperationException("Não é possível enviar e-mail de uma nota não autorizada.")
                              Controlador_Movimento_NFe.Item_Selecionado = Controlador_Movimento_NFe.Linha
                              Dim Envio As New Classe_Movimento_Envio_Email_NFe(Controlador_Movimento_NFe, _Identificacao_Nota)
                              If Envio.Controlador_NFe_Email.Enviar_SyncEmail(True, False, "").Result <> Classe_Movimento_NFe_Email.Enum_Erro.OK Then
                                  Throw New InvalidOperationException(Envio.Controlador_NFe_Email.Mensagem_Erro)
                              End If
                          End Sub)
    End Function

    ''' <summary>Prints the DANFE of the authorised note at once.</summary>
    Public Function NFe_Imprimir_Danfe() As Boolean
        Return Passo_Nota(Sub() Abrir_Danfe(True))
    End Function

    ''' <summary>Shows the DANFE of the authorised note, to print.</summary>
    Public Sub NFe_Processar_Impressao_Danfe()
        Passo_Nota(Sub() Abrir_Danfe(False))
    End Sub

    ''' <summary>The DANFE is drawn on the program's screen thread, whichever thread asks for it.</summary>
    Private Sub Abrir_Danfe(Imprimir_Direto As Boolean)
        Dim Abrir As Action = Sub() Call New Classe_Danfe().Abrir_Danfe(Controlador_Movimento_NFe, _Identificacao_Nota, {Linha.Ordem}, Imprimir_Direto)
        Dim Aplicacao = System.Windows.Application.Current
        If Aplicacao Is Nothing OrElse Aplicacao.Dispatcher.CheckAccess() Then Abrir() Else Aplicacao.Dispatcher.Invoke(Abrir)
    End Sub

    ''' <summary>
    ''' Replicates a datum of the note over its items. FRETE_MODAL: the sale's freight is shared among its products in
    ''' proportion to their totals, their ICMS following it (Configurar_Impostos_Itens).
    ''' </summary>
    Public Sub Replica_Dado_NOTA_ITEM(Dado As Utilitario_Controlador_DT.Enum_Combo_Replica_DADOS_NOTA_ITEM)
        If Dado <> Utilitario_Controlador_DT.Enum_Combo_Replica_DADOS_NOTA_ITEM.FRETE_MODAL OrElse Linha Is Nothing Then Exit Sub
        Controlador_Itens.Configurar_Impostos_Itens()
    End Sub

    ''' <summary>
    ''' The note is generated with one CFOP (its first item's): the first item whose product has its own controlled CFOP
    ''' while the items do not all share one CFOP, which must go in a note of its own; Nothing when there is none.
    ''' </summary>
    Public Shared Function Item_CFOP_Controlado_Com_Outros(Itens As IEnumerable(Of View_Movimento_Prod_Serv)) As View_Movimento_Prod_Serv
        Dim CFOPs = Itens.Select(Function(I) If(String.IsNullOrEmpty(I.Codigo_CFOP_Prod_NF), I.CFOP_NF, I.Codigo_CFOP_Prod_NF)).Distinct().Count()
        If CFOPs <= 1 Then Return Nothing
        Return Itens.FirstOrDefault(Function(I) I.Prod_Serv_Possui_CFOP_Controlado)
    End Function

End Class
