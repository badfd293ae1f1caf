Imports System.Xml.Linq
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento

''' <summary>
''' The query of the status of the NF-e / NFC-e service of the branch's state at the SEFAZ (consStatServ): the request,
''' the answer (retConsStatServ: cStat 107 in operation, 108/109 stopped ...) and the environment and state asked.
''' </summary>
Public Class Classe_NFe_Consulta_Situacao_Servico
    Inherits JaltaRio_Classe_Dados.BindableBase

    Private ReadOnly _Identificacao_Documento As Identificacao_Documento
    Private _retConsStatServ As Retorno_Status_Servico

    Public Sub New(Identificacao_Documento As Identificacao_Documento)
        _Identificacao_Documento = Identificacao_Documento
        Dim Filial = Ambiente.Filial_Atual.Instancia
        If Filial IsNot Nothing Then
            xUF = CStr(Filial.UF)
            Producao = CBool(Filial.NFe_Producao)
        End If
    End Sub

    ''' <summary>The state whose service is asked.</summary>
    Public Property xUF As String = ""

    ''' <summary>Production environment (otherwise homologation).</summary>
    Public Property Producao As Boolean

    ''' <summary>The environment asked, as text.</summary>
    Public ReadOnly Property xAmb As String
        Get
            Return If(Producao, "Produção", "Homologação")
        End Get
    End Property

    ''' <summary>The last answer of the SEFAZ.</summary>
    Public Property retConsStatServ As Retorno_Status_Servico
        Get
            Return _retConsStatServ
        End Get
        Set(value As Retorno_Status_Servico)
            SetProperty(_retConsStatServ, value)
        End Set
    End Property

    ''' <summary>The status answer: cStat, xMotivo, the average answer time in seconds (tMed) and when it was given.</summary>
    Public Class Retorno_Status_Servico
        Public Property cStat As Integer
        Public Property xMotivo As String = ""
        Public Property tMed As Integer
        Public Property dhRecbto As String = ""

        Public Shared Function Ler(XML As String) As Retorno_Status_Servico
            Dim N As XNamespace = Classe_Movimento_NFe.Namespace_NFe
            Dim Documento = XDocument.Parse(XML)
            Dim Valor = Function(Nome As String) If(Documento.Descendants(N + Nome).Select(Function(E) E.Value).FirstOrDefault(), "")
            Return New Retorno_Status_Servico With {.cStat = CInt(Val(Valor("cStat"))), .xMotivo = Valor("xMotivo"), .tMed = CInt(Val(Valor("tMed"))), .dhRecbto = Valor("dhRecbto")}
        End Function
    End Class

    ''' <summary>The request consStatServ of the state and environment.</summary>
    Public Shared Function Montar_XML_Consulta(UF As String, Producao As Boolean) As XDocument
        Dim N As XNamespace = Classe_Movimento_NFe.Namespace_NFe
        Return New XDocument(New XDeclaration("1.0", "UTF-8", Nothing),
            New XElement(N + "consStatServ", New XAttribute("versao", "4.00"),
                New XElement(N + "tpAmb", If(Producao, "1", "2")),
                New XElement(N + "cUF", Classe_Movimento_NFe.Codigo_UF(UF)),
                New XElement(N + "xServ", "STATUS")))
    End Function

    ''' <summary>Asks the SEFAZ the status of the service; retConsStatServ holds the answer.</summary>
    Public Sub Consulta_Status_Servico()
        Dim Pedido As String = Montar_XML_Consulta(xUF, Producao).ToString()
        Dim Modelo As String = Classe_NFe_Contingencia.Modelo_Documento(_Identificacao_Documento)
        retConsStatServ = Retorno_Status_Servico.Ler(New Servico_NFe_SEFAZ().Consultar_Status_Servico(Pedido, xUF, Producao, Modelo))
    End Sub

End Class
