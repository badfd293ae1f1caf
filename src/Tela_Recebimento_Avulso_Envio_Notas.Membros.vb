Imports System.Windows.Controls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports Identificacao_Documento = S9_Ambiente.Enumerador.Movimento.Identificacao_Documento

Partial Public Class Tela_Recebimento_Avulso_Envio_Notas

    ''' <summary>Shows the screen over the receipt (Em_Si disabled); while it is open the errors of the sale's note are shown on it.</summary>
    Private Sub Exibir_Dialog(Raiz As Grid, Em_Si As Grid)
        AddHandler Controlador_Movimento.NFe_Ocorreu_Erro, AddressOf Mostrar_Erro_Nota
        AddHandler Unloaded, Sub() RemoveHandler Controlador_Movimento.NFe_Ocorreu_Erro, AddressOf Mostrar_Erro_Nota
        Modulo_Animacoes.Exibir_Tela(Me, Raiz, Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Private Sub Mostrar_Erro_Nota(ex As Exception)
        Dispatcher.BeginInvoke(Sub() Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Voltar))
    End Sub

    ''' <summary>Runs a step of the sending; False, with why shown, when it failed.</summary>
    Private Function Passo(Acao As Action) As Boolean
        Try
            Acao()
            Return True
        Catch ex As Exception
            Mostrar_Erro_Nota(ex)
            Return False
        End Try
    End Function

    ''' <summary>The branch's setting of the e-mail after authorisation (the NF-e's or the NFC-e's).</summary>
    Private ReadOnly Property ENVIO_NFCE_OU_NFE As Boolean
        Get
            Return S9_Ambiente.Ambiente.NFe.NFe_Enviar_Email_Apos_Autorizar OrElse S9_Ambiente.Ambiente.NFCe.NFCe_Enviar_Email_Apos_Autorizar
        End Get
    End Property

    ''' <summary>The company issuing the note (the current branch): its legal and trade names.</summary>
    Private ReadOnly Property EXTENSAO_USUARIO As (Razao_Social As String, Nome_Fantasia As String)
        Get
            Dim Filial = S9_Ambiente.Ambiente.Filial_Atual.Instancia
            If Filial Is Nothing Then Return ("", "")
            Return (CStr(Filial.Razao_Social), CStr(Filial.Nome))
        End Get
    End Property

    ''' <summary>Whether a product of the sale is priced in dollars (its currency, Moedas, is named or symbolised so).</summary>
    Private Function TemMoedaDolar(Controlador As Classe_Movimento) As Boolean
        Dim Ordens = Controlador.Controlador_Itens.Lista_Sem_Excluidos.Select(Function(I) I.Linha_Banco_Dados.Ordem_Prod_Serv.GetValueOrDefault()).Distinct().ToList()
        Using Contexto = S9DbContext.Conectar(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9, S9_Ambiente.Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Ordens_Moedas = Contexto.Set(Of Prod_Serv)().Where(Function(P) Ordens.Contains(P.Ordem) AndAlso P.Ordem_Moeda <> 0).Select(Function(P) P.Ordem_Moeda).Distinct().ToList()
            Return Contexto.Set(Of Moedas)().Where(Function(M) Ordens_Moedas.Contains(M.Ordem)).AsEnumerable().
                Any(Function(M) If(M.Simbolo, "").ToUpperInvariant().Contains("US$") OrElse If(M.Nome, "").ToUpperInvariant().Replace("Ó", "O").Contains("DOLAR"))
        End Using
    End Function

    ''' <summary>
    ''' The sale's freight and accessory expenses shared among its products' ICMS bases (Configurar_Impostos_Itens);
    ''' the program keeps no insurance on a sale.
    ''' </summary>
    Private Function Distribuicao_ICMS_Frete_Seguro(Tipo_Nota As Utilitario_Controlador_DT.Enum_TipoNota) As Boolean
        Return Passo(Sub() Controlador_Movimento.Controlador_Itens.Configurar_Impostos_Itens())
    End Function

    ''' <summary>
    ''' The collection regime on the net price (the receipt's setting, a percentage; 0: none): its value on the sale's
    ''' net price goes into the sale's fiscal observations, which are written.
    ''' </summary>
    Private Function Regime_Recolhimento_Percentual_Preco_Liquido_Insere_Valor(Tipo_Nota As Utilitario_Controlador_DT.Enum_TipoNota) As Boolean
        Dim Percentual = Funcao_Geral.Configuracoes.REGIME_RECOLHIMENTO_PERCENTUAL_PRECO_LIQUIDO
        If Percentual = 0 Then Return True
        Return Passo(Sub()
                         With Controlador_Movimento.Linha
                             Dim Texto = "Recolhimento de " & Percentual.ToString("0.##") & "% sobre o preço líquido: R$ " &
                                         Math.Round(.Preco_Final_Somado * Percentual / 100D, 2, MidpointRounding.AwayFromZero).ToString("N2")
                             If If(.Observacao_Fiscal, "").Contains(Texto) Then Exit Sub
                             .Observacao_Fiscal = (If(.Observacao_Fiscal, "") & " " & Texto).Trim()
                         End With
                         Controlador_Movimento.Gravar_Observacoes_Fiscais()
                     End Sub)
    End Function

    ''' <summary>A product with its own controlled CFOP goes in a note of its own: False, with the product named, when the note mixes it with others.</summary>
    Private Function Controla_CFOP_Codigo_Especifico_Produtos_Unicos() As Boolean
        Dim Item = Classe_Movimento_Saida_Tela_Saida.Item_CFOP_Controlado_Com_Outros(Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Select(Function(I) I.Linha_Banco_Dados))
        If Item Is Nothing Then Return True
        Mostrar_Erro_Nota(New InvalidOperationException("O produto " & Item.Codigo & " tem CFOP controlado e deve ir em uma nota só sua; esta nota tem itens de outros CFOPs."))
        Return False
    End Function

    ''' <summary>
    ''' Before the authorised NF-e is e-mailed, the note the send screen holds is read again as authorised, with its
    ''' protocol (Retorna_nfeProc); False when it is not authorised.
    ''' </summary>
    Private Function Substitui_Nota_Por_No_Tracking(Tela_Envio As Tela_Enviar_NFe) As Task(Of Boolean)
        Return Task.Run(Function()
                            Try
                                Dim Nota = Tela_Envio.Controlador.Retorna_nfeProc(0, Identificacao_Documento.NFe)
                                Return Nota IsNot Nothing AndAlso Nota.protNFe.infProt IsNot Nothing AndAlso Not String.IsNullOrEmpty(Nota.protNFe.infProt.nProt)
                            Catch ex As Exception
                                Mostrar_Erro_Nota(ex)
                                Return False
                            End Try
                        End Function)
    End Function

End Class
