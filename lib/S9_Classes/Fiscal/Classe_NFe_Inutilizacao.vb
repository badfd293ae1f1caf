Imports System.Xml.Linq
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The voiding of a range of unused NF-e / NFC-e numbers of the current branch (table NFe_Inutilizacao): the range and
''' its justification are checked, the request (inutNFe) is built and sent to the SEFAZ (Servico_NFe_SEFAZ), and the
''' voiding is written with its protocol once the SEFAZ grants it (cStat 102).
''' </summary>
Public Class Classe_NFe_Inutilizacao
    Inherits S9Classe_Dados(Of NFe_Inutilizacao)

    Private ReadOnly _Identificacao_Documento As Identificacao_Documento

    Public Sub New(Identificacao_Documento As Identificacao_Documento)
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        _Identificacao_Documento = Identificacao_Documento
        Nova_Linha()
    End Sub

    ''' <summary>A new range of the document's model, series 1, this year.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Modelo = Classe_NFe_Contingencia.Modelo_Documento(_Identificacao_Documento)
        Linha.Serie = 1
        Linha.Ano = Date.Today.Year Mod 100
        Linha.Justificativa = ""
        Dim Filial = Ambiente.Filial_Atual.Instancia
        If Filial IsNot Nothing Then Linha.Ordem_Filial = CInt(Filial.Ordem)
        Envia_Propriedade_Alterada("Linha")
    End Sub

    ''' <summary>
    ''' The range must start at 1 or more and end at or after its start (at most 999999999); the justification must have
    ''' 15 to 255 characters.
    ''' </summary>
    Public Shared Sub Validar(Linha As NFe_Inutilizacao)
        If Linha.Numero_Inicial <= 0 Then Throw New Campo_Obrigatorio_Branco("Número Inicial", "Informe o número inicial.")
        If Linha.Numero_Final <= 0 Then Throw New Campo_Obrigatorio_Branco("Número Final", "Informe o número final.")
        If Linha.Numero_Final < Linha.Numero_Inicial Then Throw New Campo_Incorreto("Número Final", "O número final deve ser maior ou igual ao inicial.")
        If Linha.Numero_Final > 999999999 Then Throw New Campo_Incorreto("Número Final", "O número final deve ter no máximo 9 dígitos.")
        If Linha.Serie < 0 OrElse Linha.Serie > 999 Then Throw New Campo_Incorreto("Série", "A série deve estar entre 0 e 999.")
        Dim Texto As String = If(Linha.Justificativa, "").Trim()
        If Texto = "" Then Throw New Campo_Obrigatorio_Branco("Justificativa", "Informe a justificativa da inutilização.")
        If Texto.Length < 15 Then Throw New Campo_Incorreto("Justificativa", "A justificativa deve ter ao menos 15 caracteres.")
        If Texto.Length > 255 Then Throw New Tamanho_String_Maior_Que_Permitido("Justificativa", 255)
        Linha.Justificativa = Texto
    End Sub

    ''' <summary>The request of the voiding (inutNFe, layout 4.00, not signed) with its Id.</summary>
    Public Shared Function Montar_XML_Inutilizacao(Linha As NFe_Inutilizacao, UF As String, CNPJ As String, Producao As Boolean) As XDocument
        Dim N As XNamespace = Classe_Movimento_NFe.Namespace_NFe
        Dim Digitos As String = JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(CNPJ)
        If Digitos.Length <> 14 Then Throw New ArgumentException("O CNPJ do emitente deve ter 14 dígitos.")
        Dim cUF As Integer = Classe_Movimento_NFe.Codigo_UF(UF)
        Dim Id As String = "ID" & cUF.ToString("00") & Linha.Ano.ToString("00") & Digitos & CInt(Val(Linha.Modelo)).ToString("00") &
                           Linha.Serie.ToString("000") & Linha.Numero_Inicial.ToString("000000000") & Linha.Numero_Final.ToString("000000000")
        Return New XDocument(New XDeclaration("1.0", "UTF-8", Nothing),
            New XElement(N + "inutNFe", New XAttribute("versao", "4.00"),
                New XElement(N + "infInut", New XAttribute("Id", Id),
                    New XElement(N + "tpAmb", If(Producao, "1", "2")),
                    New XElement(N + "xServ", "INUTILIZAR"),
                    New XElement(N + "cUF", cUF),
                    New XElement(N + "ano", Linha.Ano.ToString("00")),
                    New XElement(N + "CNPJ", Digitos),
                    New XElement(N + "mod", CInt(Val(Linha.Modelo))),
                    New XElement(N + "serie", Linha.Serie),
                    New XElement(N + "nNFIni", Linha.Numero_Inicial),
                    New XElement(N + "nNFFin", Linha.Numero_Final),
                    New XElement(N + "xJust", Linha.Justificativa))))
    End Function

    ''' <summary>
    ''' Checks the range, sends the request, signed with the branch's certificate, to the SEFAZ and, when it answers that the numbers were voided (cStat 102),
    ''' writes the voiding with its protocol. Any other answer is thrown with the SEFAZ's reason.
    ''' </summary>
    Public Sub Enviar_Inutilizacao()
        Validar(Linha)
        Dim Filial = Ambiente.Filial_Atual.Instancia
        Dim UF As String = Classe_Movimento_NFe.UF_Filial()
        Dim Producao As Boolean = Classe_Movimento_NFe.Producao_Filial()
        Dim XML = Montar_XML_Inutilizacao(Linha, UF, CStr(Filial.CNPJ), Producao)
        Linha.XML = Classe_Movimento_NFe.Assinar_Filial(XML, "infInut")

        Dim Resposta = XDocument.Parse(New Servico_NFe_SEFAZ().Inutilizar(Linha.XML, UF, Producao))
        Dim N As XNamespace = Classe_Movimento_NFe.Namespace_NFe
        Dim cStat As String = Resposta.Descendants(N + "cStat").Select(Function(E) E.Value).FirstOrDefault()
        If cStat <> "102" Then
            Throw New InvalidOperationException("A SEFAZ não inutilizou a numeração: " & cStat & " - " & Resposta.Descendants(N + "xMotivo").Select(Function(E) E.Value).FirstOrDefault())
        End If
        Linha.Protocolo = Resposta.Descendants(N + "nProt").Select(Function(E) E.Value).FirstOrDefault()
        Linha.Data = MSSQL_GetDate()
        Gravar_Linha()
    End Sub

End Class
