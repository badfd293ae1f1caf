Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Ambiente.Enumerador.Movimento.NFe
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The issuing mode of the NF-e or NFC-e of the current branch (table NFe_Contingencia): each row records a change of
''' mode (Tipo_Contingencia, the tpEmis code: 1 normal, 2 FS, 5 FS-DA, 6 SVC-AN, 7 SVC-RS, 9 offline NFC-e) with its
''' justification; the latest row of the branch and model is the mode in force.
''' </summary>
Public Class Classe_NFe_Contingencia
    Inherits S9Classe_Dados(Of NFe_Contingencia)

    Private ReadOnly _Identificacao_Documento As Identificacao_Documento

    ''' <summary>Starts the change of mode of the NF-e (or, for NFCe, of the NFC-e) of the current branch.</summary>
    Public Sub New(Identificacao_Documento As Identificacao_Documento)
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        _Identificacao_Documento = Identificacao_Documento
        Nova_Linha()
        Linha.Modelo = Modelo_Documento(Identificacao_Documento)
        Linha.Ordem_Filial = Ordem_Filial_Atual()
        Linha.Tipo_Contingencia = CStr(CInt(NFe_Tipo_Emissao.Normal))
        Linha.Justificativa = ""
    End Sub

    Public ReadOnly Property Identificacao_Documento As Identificacao_Documento
        Get
            Return _Identificacao_Documento
        End Get
    End Property

    ''' <summary>"65" for the NFC-e (the kinds Classe_Movimento_Documentos_Fiscais.Modelo_De gives it for), "55" for the NF-e.</summary>
    Public Shared Function Modelo_Documento(Identificacao_Documento As Identificacao_Documento) As String
        Return If(Classe_Movimento_Documentos_Fiscais.Modelo_De(Identificacao_Documento) = "65", "65", "55")
    End Function

    Private Shared Function Ordem_Filial_Atual() As Integer
        If Ambiente.Filial_Atual.Instancia Is Nothing Then Return 0
        Return CInt(Ambiente.Filial_Atual.Instancia.Ordem)
    End Function

    ''' <summary>
    ''' Validates the change (Validar) and writes it with the server's date; the branch then takes the mode (Aplicar), in
    ''' its row and in the current branch, which the movement and web service screens read.
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        Validar(Linha)
        Linha.Data = MSSQL_GetDate()
        MyBase.Gravar_Linha()
        Dim Ordem_Filial = Linha.Ordem_Filial
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Aplicar(Contexto.Set(Of Filiais)().FirstOrDefault(Function(F) F.Ordem = Ordem_Filial), Linha)
            Contexto.SaveChanges()
        End Using
        If Ordem_Filial_Atual() = Ordem_Filial Then Aplicar(Ambiente.Filial_Atual.Instancia, Linha)
    End Sub

    ''' <summary>The branch's mode of the change's model: NFCe_Tipo_Emissao for the NFC-e (65), else NFe_Tipo_Emissao.</summary>
    Public Shared Sub Aplicar(Filial As Object, Linha As NFe_Contingencia)
        If Filial Is Nothing Then Exit Sub
        Dim Tipo = CInt(Val(Linha.Tipo_Contingencia))
        If Linha.Modelo = "65" Then Filial.NFCe_Tipo_Emissao = Tipo Else Filial.NFe_Tipo_Emissao = Tipo
    End Sub

    ''' <summary>
    ''' A contingency mode needs a justification of 15 to 256 characters (the size the SEFAZ accepts for xJust); the
    ''' return to normal issuing needs none.
    ''' </summary>
    Public Shared Sub Validar(Linha As NFe_Contingencia)
        If CInt(Val(Linha.Tipo_Contingencia)) = NFe_Tipo_Emissao.Normal Then Exit Sub
        Dim Texto As String = If(Linha.Justificativa, "").Trim()
        If Texto = "" Then Throw New Campo_Obrigatorio_Branco("Justificativa", "Informe a justificativa da entrada em contingência.")
        If Texto.Length < 15 Then Throw New Campo_Incorreto("Justificativa", "A justificativa deve ter ao menos 15 caracteres.")
        If Texto.Length > 256 Then Throw New Tamanho_String_Maior_Que_Permitido("Justificativa", 256)
        Linha.Justificativa = Texto
    End Sub

    ''' <summary>
    ''' The notice of the branch's issuing modes that are not normal, one line per document (NF-e, NFC-e) with its mode;
    ''' empty when both issue normally.
    ''' </summary>
    Public Shared Function Aviso_Contingencia(Tipo_Emissao_NFe As Integer, Tipo_Emissao_NFCe As Integer) As String
        Dim Nome = Function(Tipo As Integer) As String
                       Select Case Tipo
                           Case NFe_Tipo_Emissao.Contingencia_FormularioSeguranca : Return "contingência FS (Formulário de Segurança)"
                           Case NFe_Tipo_Emissao.Contigencia_FS_DA : Return "contingência FS-DA (Formulário de Segurança)"
                           Case NFe_Tipo_Emissao.SVC_AN : Return "contingência SVC-AN (Sefaz Virtual Nacional)"
                           Case NFe_Tipo_Emissao.SVC_RS : Return "contingência SVC-RS (Sefaz Virtual RS)"
                           Case NFe_Tipo_Emissao.Contingencia_OffLine : Return "contingência offline"
                           Case Else : Return "contingência (tipo de emissão " & Tipo & ")"
                       End Select
                   End Function
        Dim Linhas As New List(Of String)
        If Tipo_Emissao_NFe > 0 AndAlso Tipo_Emissao_NFe <> NFe_Tipo_Emissao.Normal Then Linhas.Add("NF-e em " & Nome(Tipo_Emissao_NFe))
        If Tipo_Emissao_NFCe > 0 AndAlso Tipo_Emissao_NFCe <> NFe_Tipo_Emissao.Normal Then Linhas.Add("NFC-e em " & Nome(Tipo_Emissao_NFCe))
        Return String.Join(Environment.NewLine, Linhas)
    End Function

    ''' <summary>The mode in force given the latest change (Contingencia_Atual): its mode, or normal issuing when none.</summary>
    Public Shared Function Tipo_Emissao(Ultima As NFe_Contingencia) As NFe_Tipo_Emissao
        If Ultima Is Nothing Then Return NFe_Tipo_Emissao.Normal
        Return CType(CInt(Val(Ultima.Tipo_Contingencia)), NFe_Tipo_Emissao)
    End Function

    ''' <summary>The latest change of mode of the document in the current branch (its date and reason), or Nothing.</summary>
    Public Shared Function Contingencia_Atual(Identificacao_Documento As Identificacao_Documento) As NFe_Contingencia
        Dim Modelo As String = Modelo_Documento(Identificacao_Documento)
        Dim Filial As Integer = Ordem_Filial_Atual()
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Return Contexto.Set(Of NFe_Contingencia)().AsNoTracking().Where(Function(C) C.Modelo = Modelo AndAlso C.Ordem_Filial = Filial).
                OrderByDescending(Function(C) C.Ordem).FirstOrDefault()
        End Using
    End Function

End Class
