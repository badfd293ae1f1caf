Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The people and companies authorised to download the NF-e XML of a customer/supplier or of a
''' carrier (table Documentos_Autorizados_XML): Pesquisar lists those of the register Ordem_Origem,
''' Nova_Linha starts one of it, Gravar_Linha checks and writes it (at most Maximo_Por_Cadastro per
''' register, as the NF-e allows).
''' </summary>
Public Class Classe_Documentos_Autorizados_XML
    Inherits S9Classe_Dados(Of Documentos_Autorizados_XML)

    Public Const Maximo_Por_Cadastro As Integer = 10

    Private ReadOnly _Origem As String

    ''' <summary>Origem: "C" for a customer/supplier, "T" for a carrier.</summary>
    Public Sub New(Origem As String)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        _Origem = Origem
        Inicia_Lista_Editavel()
    End Sub

    ''' <summary>The key of the register (Cli_For or carrier) the rows belong to.</summary>
    Public Property Ordem_Origem As Integer

    ''' <summary>Lists the rows of the register Ordem_Origem; Atualizar drops the unsaved changes of the list.</summary>
    Public Overloads Sub Pesquisar(Ordem_Origem As Integer, Atualizar As Boolean)
        Me.Ordem_Origem = Ordem_Origem
        If Atualizar Then Cancela_Alteracoes()
        Inicia_Lista_Editavel()
        Dim Origem = _Origem
        For Each Documento In Contexto_Lista.Set(Of Documentos_Autorizados_XML)().Where(Function(D) D.Origem = Origem AndAlso D.Ordem_Origem = Ordem_Origem).OrderBy(Function(D) D.Nome).ToList()
            Lista.Add(Documento)
        Next
    End Sub

    ''' <summary>A new row of the register Ordem_Origem, of a company.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Origem = _Origem
        Linha.Ordem_Origem = Ordem_Origem
        Linha.Tipo = "J"
    End Sub

    ''' <summary>
    ''' Writes the row. Throws Campo_Obrigatorio_Branco without a name or document,
    ''' Campo_Incorreto for a wrong CNPJ/CPF, one already listed or one past the limit.
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        If Linha.Ordem_Origem = 0 Then Linha.Ordem_Origem = Ordem_Origem
        If String.IsNullOrWhiteSpace(Linha.Nome) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Nome")
        Dim Pessoa_Juridica = Linha.Tipo <> "F"
        Dim Campo = If(Pessoa_Juridica, "CNPJ", "CPF")
        Dim Digitos = JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(If(Pessoa_Juridica, Linha.CNPJ, Linha.CPF))
        If Digitos = "" Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco(Campo)
        If Not Documento_Valido(Digitos) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto(Campo, "O " & Campo & " digitado não é válido.")

        Dim Origem = Linha.Origem
        Dim Ordem_Cadastro = Linha.Ordem_Origem
        Dim Ordem_Atual = Linha.Ordem
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Outros = Contexto.Set(Of Documentos_Autorizados_XML)().Where(Function(D) D.Origem = Origem AndAlso D.Ordem_Origem = Ordem_Cadastro AndAlso D.Ordem <> Ordem_Atual).ToList()
            If Outros.Any(Function(D) JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(If(D.Tipo = "F", D.CPF, D.CNPJ)) = Digitos) Then
                Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto(Campo, "Este " & Campo & " já está autorizado.")
            End If
            If Outros.Count >= Maximo_Por_Cadastro Then
                Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto(Campo, "São permitidos no máximo " & Maximo_Por_Cadastro & " documentos autorizados.")
            End If
        End Using
        If Pessoa_Juridica Then Linha.CPF = "" Else Linha.CNPJ = ""
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>Whether the digits are a CPF (11) or CNPJ (14) with the right check digits.</summary>
    Public Shared Function Documento_Valido(Digitos As String) As Boolean
        If Digitos Is Nothing OrElse Not Digitos.All(AddressOf Char.IsDigit) Then Return False
        If Digitos.Length <> 11 AndAlso Digitos.Length <> 14 Then Return False
        If Digitos.Distinct().Count() = 1 Then Return False
        Dim Base = Digitos.Substring(0, Digitos.Length - 2)
        Base &= Digito(Base)
        Base &= Digito(Base)
        Return Base = Digitos
    End Function

    ''' <summary>The check digit of the CPF (weights 2 to 11) or CNPJ (weights 2 to 9 again) digits.</summary>
    Private Shared Function Digito(Numeros As String) As String
        Dim Soma = 0
        Dim Peso = 2
        Dim Cnpj = Numeros.Length >= 12
        For I = Numeros.Length - 1 To 0 Step -1
            Soma += (AscW(Numeros(I)) - AscW("0"c)) * Peso
            Peso += 1
            If Cnpj AndAlso Peso > 9 Then Peso = 2
        Next
        Dim Resto = Soma Mod 11
        Return If(Resto < 2, "0", (11 - Resto).ToString())
    End Function

End Class
