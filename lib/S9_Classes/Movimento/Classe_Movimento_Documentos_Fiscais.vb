Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The fiscal documents issued for a movement (table Movimento_Documentos_Fiscais): one row per
''' document model ("55" NF-e, "65" NFC-e ...). Pesquisar reads those of a movement.
''' </summary>
Public Class Classe_Movimento_Documentos_Fiscais
    Inherits S9Classe_Dados(Of Movimento_Documentos_Fiscais)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        Linha = New Movimento_Documentos_Fiscais
    End Sub

    Private _Controlador_NFe_Eventos As Classe_NFe_Eventos

    ''' <summary>The events (cancellation, correction letter) of the movement's NF-e or NFC-e.</summary>
    Public ReadOnly Property Controlador_NFe_Eventos As Classe_NFe_Eventos
        Get
            If _Controlador_NFe_Eventos Is Nothing Then _Controlador_NFe_Eventos = New Classe_NFe_Eventos
            Return _Controlador_NFe_Eventos
        End Get
    End Property

    ''' <summary>The model of the consumer sale note filled by hand (model 02).</summary>
    Public Const Modelo_Nota_Consumidor As String = "02"

    ''' <summary>The model of the fiscal coupon printed by the fiscal printer (ECF).</summary>
    Public Const Modelo_Cupom_Fiscal As String = "2D"

    ''' <summary>The consumer sale note of the movement, being filled by the screen (Inicializa_Nota_Consumidor).</summary>
    Public Property Nota_Consumidor As Movimento_Documentos_Fiscais

    ''' <summary>
    ''' Starts the consumer sale note of the movement: the one it already has, or a new one of model
    ''' 02 with no series, number or date yet. Gravar_Nota_Consumidor writes it with the movement.
    ''' </summary>
    Public Sub Inicializa_Nota_Consumidor()
        Nota_Consumidor = If(Resumo_Documento(Modelo_Nota_Consumidor), New Movimento_Documentos_Fiscais With {.Modelo = Modelo_Nota_Consumidor})
        Envia_Propriedade_Alterada("Nota_Consumidor")
    End Sub

    ''' <summary>Writes the consumer sale note, once it has a number, tied to the movement.</summary>
    Public Sub Gravar_Nota_Consumidor(Ordem_Movimento As Integer)
        If Nota_Consumidor Is Nothing OrElse String.IsNullOrWhiteSpace(Nota_Consumidor.Numero) Then Exit Sub
        Gravar_Documento(Nota_Consumidor, Ordem_Movimento)
    End Sub

    ''' <summary>Writes a document of the movement (a new one, or the changes of one written), tied to the movement.</summary>
    Public Sub Gravar_Documento(Documento As Movimento_Documentos_Fiscais, Ordem_Movimento As Integer)
        Documento.Ordem_Movimento = Ordem_Movimento
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            If Documento.Ordem = 0 Then
                Contexto.Set(Of Movimento_Documentos_Fiscais)().Add(Documento)
            Else
                Contexto.Set(Of Movimento_Documentos_Fiscais)().Attach(Documento)
                Contexto.Entry(Documento).State = Entity.EntityState.Modified
            End If
            Contexto.SaveChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Reads the documents of the movement into Lista, and its (last) document into Linha: a new empty row when it has none.
    ''' </summary>
    Public Overloads Sub Pesquisar(Ordem_Movimento As Integer)
        Executa_Pesquisa(Contexto_Lista.Set(Of Movimento_Documentos_Fiscais)().
                            Where(Function(D) D.Ordem_Movimento = Ordem_Movimento).
                            OrderBy(Function(D) D.Ordem), 1)
        Linha = If(Lista?.OfType(Of Movimento_Documentos_Fiscais)().LastOrDefault(), New Movimento_Documentos_Fiscais With {.Ordem_Movimento = Ordem_Movimento})
    End Sub

    ''' <summary>Whether the movement has a document of the model read by Pesquisar.</summary>
    Public Function Tem_Documento(Modelo As String) As Boolean
        Return Resumo_Documento(Modelo) IsNot Nothing
    End Function

    ''' <summary>The movement's (last) document of the model, or Nothing.</summary>
    Public Function Resumo_Documento(Modelo As String) As Movimento_Documentos_Fiscais
        If Lista Is Nothing Then Return Nothing
        Return Lista.OfType(Of Movimento_Documentos_Fiscais)().LastOrDefault(Function(D) D.Modelo = Modelo)
    End Function

#Region "Documento do modelo"
    ''' <summary>Reads the movement's (last) document of the model into Linha; False, with a new empty row, when it has none.</summary>
    Public Overloads Function Acha1(Modelo As String, Ordem_Movimento As Integer) As Boolean
        Dim Ordem As Integer
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Ordem = Contexto.Set(Of Movimento_Documentos_Fiscais)().Where(Function(D) D.Ordem_Movimento = Ordem_Movimento AndAlso D.Modelo = Modelo).
                        OrderByDescending(Function(D) D.Ordem).Select(Function(D) D.Ordem).FirstOrDefault()
        End Using
        If Ordem <> 0 AndAlso Acha1(CLng(Ordem)) Then Return True
        Linha = New Movimento_Documentos_Fiscais With {.Ordem_Movimento = Ordem_Movimento}
        Return False
    End Function
#End Region

    ''' <summary>Reads the movement's (last) document of the kind given into Linha; False when it has none.</summary>
    Public Overloads Function Acha1(Identificacao As S9_Ambiente.Enumerador.Movimento.Identificacao_Documento, Ordem_Movimento As Integer) As Boolean
        Return Acha1(Modelo_De(Identificacao), Ordem_Movimento)
    End Function

    ''' <summary>The note model code of a kind of fiscal document ("" for a kind without one).</summary>
    Public Shared Function Modelo_De(Identificacao As S9_Ambiente.Enumerador.Movimento.Identificacao_Documento) As String
        Select Case Identificacao
            Case S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.Cupom_Fiscal : Return Modelo_Cupom_Fiscal
            Case S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.Nota_ao_Consumidor : Return Modelo_Nota_Consumidor
            Case S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe, S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.Nota_Fiscal : Return "55"
            Case S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFCe, S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFC_e, S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.FISCAL_NFCE : Return "65"
            Case Else : Return ""
        End Select
    End Function

End Class
