Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' An NF-e as its XML file holds it (layout of the portal fiscal, namespace
''' http://www.portalfiscal.inf.br/nfe): the note (NFe.infNFe: identification, issuer, recipient,
''' items with their taxes, totals, transport and duplicates) and, once authorised, its protocol
''' (protNFe.infProt). Ler reads a file of an authorised note (root nfeProc) or of the note alone
''' (root NFe). Only the groups the entry of a purchase reads are kept.
''' </summary>
<XmlRoot("nfeProc", [Namespace]:=nfeProc.NS)>
Public Class nfeProc

    Public Const NS As String = "http://www.portalfiscal.inf.br/nfe"

    Public Property NFe As TNFe
    Public Property protNFe As TprotNFe

    ''' <summary>Reads an NF-e file's text: an authorised note (nfeProc) or a note alone (NFe).</summary>
    Public Shared Function Ler(Leitor As TextReader) As nfeProc
        Dim Documento As New XmlDocument
        Documento.Load(Leitor)
        Dim Raiz = Documento.DocumentElement
        If Raiz Is Nothing OrElse Raiz.NamespaceURI <> NS Then Throw New InvalidDataException("O arquivo não é o XML de uma NF-e.")
        Using Nodo As New XmlNodeReader(Raiz)
            Select Case Raiz.LocalName
                Case "nfeProc"
                    Return DirectCast(New XmlSerializer(GetType(nfeProc)).Deserialize(Nodo), nfeProc)
                Case "NFe"
                    Dim Nota = DirectCast(New XmlSerializer(GetType(TNFe), New XmlRootAttribute("NFe") With {.Namespace = NS}).Deserialize(Nodo), TNFe)
                    Return New nfeProc With {.NFe = Nota}
                Case Else
                    Throw New InvalidDataException("O arquivo não é o XML de uma NF-e.")
            End Select
        End Using
    End Function

    <XmlType([Namespace]:=NS)> Public Class TNFe
        Public Property infNFe As TinfNFe
    End Class

    <XmlType([Namespace]:=NS)> Public Class TinfNFe
        <XmlAttribute> Public Property Id As String
        Public Property ide As Tide
        Public Property emit As Temit
        Public Property dest As Tdest
        <XmlElement("det")> Public Property det As New List(Of Tdet)
        Public Property total As Ttotal
        Public Property transp As Ttransp
        Public Property cobr As Tcobr

        ''' <summary>The access key (the Id without its "NFe" prefix).</summary>
        <XmlIgnore> Public ReadOnly Property Chave As String
            Get
                Return If(Id, "").Replace("NFe", "")
            End Get
        End Property
    End Class

    <XmlType([Namespace]:=NS)> Public Class Tide
        Public Property natOp As String
        Public Property [mod] As String
        Public Property serie As String
        Public Property nNF As String
        Public Property dhEmi As String
        Public Property dEmi As String

        ''' <summary>The issue date (dhEmi of layout 3.10 on, dEmi before).</summary>
        <XmlIgnore> Public ReadOnly Property Data_Emissao As Date?
            Get
                Dim Texto = If(String.IsNullOrEmpty(dhEmi), dEmi, dhEmi)
                If String.IsNullOrEmpty(Texto) Then Return Nothing
                Return DateTimeOffset.Parse(Texto, Globalization.CultureInfo.InvariantCulture).DateTime
            End Get
        End Property
    End Class

    <XmlType([Namespace]:=NS)> Public Class Temit
        Public Property CNPJ As String
        Public Property CPF As String
        Public Property xNome As String
        Public Property xFant As String
        Public Property IE As String
        Public Property CRT As String
    End Class

    <XmlType([Namespace]:=NS)> Public Class Tdest
        Public Property CNPJ As String
        Public Property CPF As String
        Public Property xNome As String
    End Class

    <XmlType([Namespace]:=NS)> Public Class Tdet
        <XmlAttribute> Public Property nItem As Integer
        Public Property prod As Tprod
        Public Property imposto As Timposto
    End Class

    <XmlType([Namespace]:=NS)> Public Class Tprod
        Public Property cProd As String
        Public Property cEAN As String
        Public Property xProd As String
        Public Property NCM As String
        Public Property CFOP As String
        Public Property uCom As String
        Public Property qCom As Decimal
        Public Property vUnCom As Decimal
        Public Property vProd As Decimal
        Public Property vFrete As Decimal
        Public Property vSeg As Decimal
        Public Property vDesc As Decimal
        Public Property vOutro As Decimal
    End Class

    <XmlType([Namespace]:=NS)> Public Class Timposto
        Public Property ICMS As TICMS
        Public Property IPI As TIPI
        Public Property PIS As TPIS
        Public Property COFINS As TCOFINS
        ''' <summary>Present only on a service item.</summary>
        Public Property ISSQN As TISSQN
    End Class

    ''' <summary>The item's ICMS: one of its groups, by CST (regime normal) or CSOSN (Simples Nacional).</summary>
    <XmlType([Namespace]:=NS)> Public Class TICMS
        Public Property ICMS00 As TICMS_Grupo
        Public Property ICMS10 As TICMS_Grupo
        Public Property ICMS20 As TICMS_Grupo
        Public Property ICMS30 As TICMS_Grupo
        Public Property ICMS40 As TICMS_Grupo
        Public Property ICMS51 As TICMS_Grupo
        Public Property ICMS60 As TICMS_Grupo
        Public Property ICMS70 As TICMS_Grupo
        Public Property ICMS90 As TICMS_Grupo
        Public Property ICMSSN101 As TICMS_Grupo
        Public Property ICMSSN102 As TICMS_Grupo
        Public Property ICMSSN201 As TICMS_Grupo
        Public Property ICMSSN202 As TICMS_Grupo
        Public Property ICMSSN500 As TICMS_Grupo
        Public Property ICMSSN900 As TICMS_Grupo

        ''' <summary>The group the item has.</summary>
        <XmlIgnore> Public ReadOnly Property Grupo As TICMS_Grupo
            Get
                Return {ICMS00, ICMS10, ICMS20, ICMS30, ICMS40, ICMS51, ICMS60, ICMS70, ICMS90,
                        ICMSSN101, ICMSSN102, ICMSSN201, ICMSSN202, ICMSSN500, ICMSSN900}.FirstOrDefault(Function(G) G IsNot Nothing)
            End Get
        End Property
    End Class

    <XmlType([Namespace]:=NS)> Public Class TICMS_Grupo
        Public Property orig As String
        Public Property CST As String
        Public Property CSOSN As String
        Public Property vBC As Decimal
        Public Property pRedBC As Decimal
        Public Property pICMS As Decimal
        Public Property vICMS As Decimal
        Public Property pMVAST As Decimal
        Public Property vBCST As Decimal
        Public Property pICMSST As Decimal
        Public Property vICMSST As Decimal
    End Class

    <XmlType([Namespace]:=NS)> Public Class TIPI
        Public Property IPITrib As TIPITrib
    End Class

    <XmlType([Namespace]:=NS)> Public Class TIPITrib
        Public Property CST As String
        Public Property vBC As Decimal
        Public Property pIPI As Decimal
        Public Property vIPI As Decimal
    End Class

    <XmlType([Namespace]:=NS)> Public Class TPIS
        Public Property PISAliq As TPIS_Grupo
        Public Property PISNT As TPIS_Grupo
        Public Property PISOutr As TPIS_Grupo
    End Class

    <XmlType([Namespace]:=NS)> Public Class TPIS_Grupo
        Public Property CST As String
        Public Property vBC As Decimal
        Public Property pPIS As Decimal
        Public Property vPIS As Decimal
    End Class

    <XmlType([Namespace]:=NS)> Public Class TCOFINS
        Public Property COFINSAliq As TCOFINS_Grupo
        Public Property COFINSNT As TCOFINS_Grupo
        Public Property COFINSOutr As TCOFINS_Grupo
    End Class

    <XmlType([Namespace]:=NS)> Public Class TCOFINS_Grupo
        Public Property CST As String
        Public Property vBC As Decimal
        Public Property pCOFINS As Decimal
        Public Property vCOFINS As Decimal
    End Class

    <XmlType([Namespace]:=NS)> Public Class TISSQN
        Public Property vBC As Decimal
        Public Property vAliq As Decimal
        Public Property vISSQN As Decimal
    End Class

    <XmlType([Namespace]:=NS)> Public Class Ttotal
        Public Property ICMSTot As TICMSTot
    End Class

    <XmlType([Namespace]:=NS)> Public Class TICMSTot
        Public Property vBC As Decimal
        Public Property vICMS As Decimal
        Public Property vBCST As Decimal
        Public Property vST As Decimal
        Public Property vProd As Decimal
        Public Property vFrete As Decimal
        Public Property vSeg As Decimal
        Public Property vDesc As Decimal
        Public Property vIPI As Decimal
        Public Property vOutro As Decimal
        Public Property vNF As Decimal
    End Class

    <XmlType([Namespace]:=NS)> Public Class Ttransp
        Public Property modFrete As String
    End Class

    <XmlType([Namespace]:=NS)> Public Class Tcobr
        <XmlElement("dup")> Public Property dup As New List(Of Tdup)
    End Class

    <XmlType([Namespace]:=NS)> Public Class Tdup
        Public Property nDup As String
        Public Property dVenc As String
        Public Property vDup As Decimal
    End Class

    <XmlType([Namespace]:=NS)> Public Class TprotNFe
        Public Property infProt As TinfProt
    End Class

    <XmlType([Namespace]:=NS)> Public Class TinfProt
        Public Property chNFe As String
        Public Property dhRecbto As String
        Public Property nProt As String
        Public Property cStat As String
        Public Property xMotivo As String
    End Class

End Class
