Imports System.Globalization
Imports System.Text

''' <summary>
''' The CNAB remittance file of slips of one bank account, which registers them at the bank: in the layout of 240
''' positions (file header, batch header, segments P and Q of each slip, batch and file trailers) or of 400 (header,
''' one detail of each slip, trailer). Every line has the layout's size; text goes in upper case without accents,
''' padded with blanks on the right, numbers with zeros on the left, values in cents.
''' </summary>
Public Class Remessa_Cnab

    ''' <summary>The layouts a remittance is written in.</summary>
    Public Shared ReadOnly Property Layouts As Integer() = {240, 400}

    ''' <summary>
    ''' The lines of the remittance number Numero_Remessa written on Data of the slips given (all of one bank account,
    ''' whose beneficiary the first slip names), in the layout of 240 or 400 positions.
    ''' </summary>
    Public Shared Function Linhas(Layout As Integer, Numero_Remessa As Integer, Data As Date, Boletos As IList(Of Boleto)) As List(Of String)
        If Boletos Is Nothing OrElse Boletos.Count = 0 Then Throw New ArgumentException("A remessa não tem boletos.")
        Select Case Layout
            Case 240 : Return Linhas_240(Numero_Remessa, Data, Boletos)
            Case 400 : Return Linhas_400(Numero_Remessa, Data, Boletos)
            Case Else : Throw New NotSupportedException("Layout CNAB não suportado: " & Layout)
        End Select
    End Function

    Private Shared Function Linhas_240(Numero_Remessa As Integer, Data As Date, Boletos As IList(Of Boleto)) As List(Of String)
        Dim Primeiro = Boletos(0), Empresa = Primeiro.Beneficiario_Info
        Dim Banco = N(CInt(Primeiro.Banco), 3)
        Dim Inscricao = Tipo_Inscricao(Empresa.Documento) & N(Empresa.Documento, 15)
        Dim Conta_Empresa = N(Empresa.Agencia, 5) & A(Empresa.Digito_Agencia, 1) & N(Empresa.Conta, 12) & A(Empresa.Digito_Conta, 1) & A(Empresa.Digito_Agencia_Conta, 1)
        Dim Linhas As New List(Of String) From {
            Banco & "0000" & "0" & A("", 9) & Tipo_Inscricao(Empresa.Documento) & N(Empresa.Documento, 14) & A(Empresa.Codigo, 20) & Conta_Empresa & A(Empresa.Nome, 30) & A(Primeiro.Banco.ToString(), 30) &
            A("", 10) & "1" & Data.ToString("ddMMyyyy") & Data.ToString("HHmmss") & N(Numero_Remessa, 6) & "089" & "00000" & A("", 69),
            Banco & "0001" & "1" & "R" & "01" & "  " & "044" & " " & Inscricao & A(Empresa.Codigo, 20) & Conta_Empresa & A(Empresa.Nome, 30) &
            A("", 40) & A("", 40) & N(Numero_Remessa, 8) & Data.ToString("ddMMyyyy") & N(0, 8) & A("", 33)}
        Dim Sequencia = 0
        For Each Slip In Boletos
            Dim Titulo = Slip.Boleto_Info, Pagador = Slip.Pagador_Info
            Sequencia += 1
            Linhas.Add(Banco & "0001" & "3" & N(Sequencia, 5) & "P" & " " & "01" & Conta_Empresa & A(Slip.Nosso_Numero_Completo, 20) &
                       N(Empresa.Carteira, 1) & "1" & "1" & "2" & "2" & A(Titulo.Numero_Documento, 15) & Titulo.Data_Vencimento.ToString("ddMMyyyy") &
                       V(Titulo.Valor_Documento, 15) & N(0, 5) & "0" & "02" & "N" & Titulo.Data_Documento.ToString("ddMMyyyy") &
                       "3" & N(0, 8) & V(Titulo.Valor_Mora_Multa, 15) & If(Titulo.Valor_Desconto > 0, "1", "0") & N(0, 8) & V(Titulo.Valor_Desconto, 15) &
                       V(0D, 15) & V(0D, 15) & A(Titulo.Numero_Documento, 25) & "3" & "00" & "1" & "000" & "09" & N(0, 10) & " ")
            Sequencia += 1
            Linhas.Add(Banco & "0001" & "3" & N(Sequencia, 5) & "Q" & " " & "01" & Tipo_Inscricao(Pagador.Documento) & N(Pagador.Documento, 15) &
                       A(Pagador.Nome, 40) & A(Pagador.Endereco_Logradouro, 40) & A(Pagador.Bairro, 15) & N(Pagador.Cep, 8) & A(Pagador.Cidade, 15) &
                       A(Pagador.UF, 2) & "0" & N(0, 15) & A(Pagador.Avalista, 40) & "000" & A("", 20) & A("", 8))
        Next
        Linhas.Add(Banco & "0001" & "5" & A("", 9) & N(Sequencia + 2, 6) & N(Boletos.Count, 6) & V(Boletos.Sum(Function(B) B.Boleto_Info.Valor_Documento), 17) & A("", 194))
        Linhas.Add(Banco & "9999" & "9" & A("", 9) & N(1, 6) & N(Linhas.Count + 1, 6) & N(0, 6) & A("", 205))
        Return Linhas
    End Function

    Private Shared Function Linhas_400(Numero_Remessa As Integer, Data As Date, Boletos As IList(Of Boleto)) As List(Of String)
        Dim Primeiro = Boletos(0), Empresa = Primeiro.Beneficiario_Info
        Dim Transmissao = N(Empresa.Agencia, 4) & N(Empresa.Codigo, 8) & N(Empresa.Conta, 8)
        Dim Linhas As New List(Of String) From {
            "0" & "1" & "REMESSA" & "01" & A("COBRANCA", 15) & Transmissao & A(Empresa.Nome, 30) & N(CInt(Primeiro.Banco), 3) & A(Primeiro.Banco.ToString(), 15) &
            Data.ToString("ddMMyy") & N(0, 16) & A("", 275) & N(Numero_Remessa, 3) & N(1, 6)}
        For Each Slip In Boletos
            Dim Titulo = Slip.Boleto_Info, Pagador = Slip.Pagador_Info
            Linhas.Add("1" & Tipo_Inscricao(Empresa.Documento).PadLeft(2, "0"c) & N(Empresa.Documento, 14) & Transmissao & A(Titulo.Numero_Documento, 25) &
                       Direita(N(Slip.Nosso_Numero_Completo, 13), 8) & N(0, 6) & " " & "0" & N(0, 4) & "00" & N(0, 13) & A("", 4) & N(0, 6) &
                       N(Empresa.Carteira, 1) & "01" & A(Titulo.Numero_Documento, 10) & Titulo.Data_Vencimento.ToString("ddMMyy") & V(Titulo.Valor_Documento, 13) &
                       N(CInt(Slip.Banco), 3) & N(0, 5) & "01" & "N" & Titulo.Data_Documento.ToString("ddMMyy") & "00" & "00" & V(Titulo.Valor_Mora_Multa, 13) &
                       N(0, 6) & V(Titulo.Valor_Desconto, 13) & V(0D, 13) & V(0D, 13) & Tipo_Inscricao(Pagador.Documento).PadLeft(2, "0"c) &
                       N(Pagador.Documento, 14) & A(Pagador.Nome, 40) & A(Pagador.Endereco_Logradouro, 40) & A(Pagador.Bairro, 12) & N(Pagador.Cep, 8) &
                       A(Pagador.Cidade, 15) & A(Pagador.UF, 2) & A(Pagador.Avalista, 30) & " " & "I" & "00" & A("", 6) & "00" & " " & N(Linhas.Count + 1, 6))
        Next
        Linhas.Add("9" & N(Linhas.Count + 1, 6) & V(Boletos.Sum(Function(B) B.Boleto_Info.Valor_Documento), 13) & N(0, 374) & N(Linhas.Count + 1, 6))
        Return Linhas
    End Function

    ''' <summary>1 for a CPF (11 digits), 2 for a CNPJ.</summary>
    Private Shared Function Tipo_Inscricao(Documento As String) As String
        Return If(Somente_Digitos(Documento).Length = 11, "1", "2")
    End Function

    Private Shared Function Somente_Digitos(Texto As String) As String
        Return New String(If(Texto, "").Where(Function(C) Char.IsDigit(C)).ToArray())
    End Function

    ''' <summary>A numeric field: the digits of the text, zeros on the left, the rightmost digits when longer.</summary>
    Private Shared Function N(Valor As Object, Tamanho As Integer) As String
        Dim Digitos = Somente_Digitos(Convert.ToString(Valor, CultureInfo.InvariantCulture))
        Return Direita(Digitos.PadLeft(Tamanho, "0"c), Tamanho)
    End Function

    ''' <summary>A value field: the value in cents, zeros on the left.</summary>
    Private Shared Function V(Valor As Decimal, Tamanho As Integer) As String
        Return N(Math.Round(Math.Abs(Valor) * 100D).ToString("0", CultureInfo.InvariantCulture), Tamanho)
    End Function

    ''' <summary>A text field: upper case without accents, blanks on the right, cut at the size.</summary>
    Private Shared Function A(Valor As String, Tamanho As Integer) As String
        Dim Sem_Acentos As New StringBuilder
        For Each C In If(Valor, "").Normalize(NormalizationForm.FormD)
            If CharUnicodeInfo.GetUnicodeCategory(C) = UnicodeCategory.NonSpacingMark Then Continue For
            Sem_Acentos.Append(If(Char.IsControl(C), " "c, C))
        Next
        Dim Texto = Sem_Acentos.ToString().ToUpperInvariant()
        Return If(Texto.Length > Tamanho, Texto.Substring(0, Tamanho), Texto.PadRight(Tamanho))
    End Function

    Private Shared Function Direita(Texto As String, Tamanho As Integer) As String
        Return If(Texto.Length > Tamanho, Texto.Substring(Texto.Length - Tamanho), Texto)
    End Function

End Class
