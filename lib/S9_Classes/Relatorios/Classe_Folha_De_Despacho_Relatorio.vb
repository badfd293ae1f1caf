Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The dispatch sheet of a sale: the label that goes on the package, addressed to the movement's customer at the
''' address chosen (Tipo_Entrega: his main, delivery or billing address), with the kind of shipping (or the one typed
''' in Outros), two lines of remarks and, in the second layout, the sender (the current branch). Printed on the
''' system's printer, or on an Argox label printer in its own language (PPLA) with the heat and margins of the sale's
''' settings (Temperatura_Argox, Margem_Esquerda, Margem_Superior).
''' </summary>
Public Class Classe_Folha_De_Despacho_Relatorio
    Inherits BindableBase

    Private _Tipo_Entrega As Tipo_Entrega_Folha_Despacho = Tipo_Entrega_Folha_Despacho.Endereco_Principal

    ''' <summary>The customer (or supplier) of the movement, read again from his register for the addresses.</summary>
    Public ReadOnly Property Cliente As Cli_For

    Public Sub New(Linha As View_Cli_For_Movimento)
        If Linha Is Nothing OrElse Linha.Ordem = 0 Then Exit Sub
        Dim Ordem = Linha.Ordem
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Cliente = Contexto.Set(Of Cli_For)().AsNoTracking().FirstOrDefault(Function(C) C.Ordem = Ordem)
        End Using
    End Sub

    ''' <summary>For a customer already read.</summary>
    Public Sub New(Cliente As Cli_For)
        Me.Cliente = Cliente
    End Sub

    Public Property Tipo_Entrega As Tipo_Entrega_Folha_Despacho
        Get
            Return _Tipo_Entrega
        End Get
        Set(value As Tipo_Entrega_Folha_Despacho)
            SetProperty(_Tipo_Entrega, value)
        End Set
    End Property

    Public ReadOnly Property Lista_Tipos_Entrega As New List(Of JaltaRio_Funcoes.Enum_Combo) From {
        New JaltaRio_Funcoes.Enum_Combo(Tipo_Entrega_Folha_Despacho.Endereco_Principal, 0, "Endereço principal", Nothing),
        New JaltaRio_Funcoes.Enum_Combo(Tipo_Entrega_Folha_Despacho.Endereco_De_Entrega, 1, "Endereço de entrega", Nothing),
        New JaltaRio_Funcoes.Enum_Combo(Tipo_Entrega_Folha_Despacho.Endereco_De_Cobranca, 2, "Endereço de cobrança", Nothing)}

    ''' <summary>0: the recipient alone; 1: the recipient and the sender.</summary>
    Public Property Layout As Integer
    Public ReadOnly Property Lista_Layouts As New List(Of String) From {"Destinatário", "Destinatário e remetente"}

    ''' <summary>How the package goes; "Outros" takes the text of Outros.</summary>
    Public Property Tipo_Envio As String = "Correios"
    Public ReadOnly Property Lista_Tipos_Envio As New List(Of String) From {"Correios", "Sedex", "Transportadora", "Entrega própria", "Outros"}
    Public Property Outros As String
    Public Property Observacao As String
    Public Property Observacao_2 As String

    Public Property Temperatura_Argox As Integer = 10
    Public Property Margem_Esquerda As Integer
    Public Property Margem_Superior As Integer
    ''' <summary>The printer to print on; the system's default when empty.</summary>
    Public Property Impressora As String

    ''' <summary>The lines of the sheet, as printed.</summary>
    Public Function Linhas_Folha() As List(Of String)
        If Layout < 0 OrElse Layout >= Lista_Layouts.Count Then Throw New Campo_Incorreto("Layout", "Escolha o layout da folha de despacho.")
        If Cliente Is Nothing Then Throw New Campo_Incorreto("Cliente", "O movimento não tem cliente para o despacho.")
        Dim Endereco, Bairro, CEP, Cidade, UF As String
        Select Case Tipo_Entrega
            Case Tipo_Entrega_Folha_Despacho.Endereco_De_Entrega
                Endereco = Cliente.Endereco_Entr : Bairro = Cliente.Bairro_Entr : CEP = Cliente.CEP_Entr : Cidade = Cliente.Cidade_Entr : UF = Cliente.Estado_Entr
            Case Tipo_Entrega_Folha_Despacho.Endereco_De_Cobranca
                Endereco = Cliente.Endereco_Cob : Bairro = Cliente.Bairro_Cob : CEP = Cliente.CEP_Cob : Cidade = Cliente.Cidade_Cob : UF = Cliente.Estado_Cob
            Case Else
                Endereco = Trim(Cliente.Endereco & If(String.IsNullOrWhiteSpace(Cliente.Numero), "", ", " & Cliente.Numero) & " " & Cliente.Complemento)
                Bairro = Cliente.Bairro : CEP = Cliente.CEP : Cidade = Cliente.Cidade : UF = Cliente.Estado
        End Select
        If String.IsNullOrWhiteSpace(Endereco) Then Throw New Campo_Incorreto("Usar", "O cliente não tem este endereço no cadastro.")

        Dim Linhas As New List(Of String) From {"DESTINATÁRIO:", Cliente.Nome, Endereco}
        If Not String.IsNullOrWhiteSpace(Bairro) Then Linhas.Add(Bairro)
        Linhas.Add(Trim(If(String.IsNullOrWhiteSpace(CEP), "", "CEP " & CEP & " - ") & Cidade & If(String.IsNullOrWhiteSpace(UF), "", "/" & UF)))
        Dim Envio = If(Tipo_Envio = "Outros", Outros, Tipo_Envio)
        If Not String.IsNullOrWhiteSpace(Envio) Then Linhas.Add("Envio: " & Envio)
        If Not String.IsNullOrWhiteSpace(Observacao) Then Linhas.Add(Observacao)
        If Not String.IsNullOrWhiteSpace(Observacao_2) Then Linhas.Add(Observacao_2)
        If Layout = 1 Then
            Dim Filial = Ambiente.Filial_Atual.Instancia
            Linhas.Add("REMETENTE:")
            Linhas.Add(Ambiente.Sistema.Nome_Empresa)
            If Filial IsNot Nothing Then
                Linhas.Add(Filial.Endereco & If(String.IsNullOrWhiteSpace(Filial.Bairro), "", " - " & Filial.Bairro))
                Linhas.Add(Trim(If(String.IsNullOrWhiteSpace(Filial.CEP), "", "CEP " & Filial.CEP & " - ") & Filial.Cidade & If(String.IsNullOrWhiteSpace(Filial.UF), "", "/" & Filial.UF)))
            End If
        End If
        Return Linhas
    End Function

    ''' <summary>
    ''' The sheet in the Argox printers' language (PPLA): the heat, then each line in the printer's font 9 from the top
    ''' margin down, each 30 dots below the last, from the left margin, then the print command.
    ''' </summary>
    Public Function Comandos_Argox(Linhas As List(Of String)) As String
        Dim Texto As New Text.StringBuilder
        Texto.Append(ChrW(2) & "L" & vbCr).Append("D11" & vbCr).Append("H" & Math.Max(0, Math.Min(20, Temperatura_Argox)).ToString("00") & vbCr)
        ' PPLA counts rows from the bottom of the label: the first line is the highest.
        For I = 0 To Linhas.Count - 1
            Dim Linha = Math.Max(0, 400 - Margem_Superior - I * 30)
            Texto.Append("1911000" & Linha.ToString("0000") & Math.Max(0, Margem_Esquerda).ToString("0000") & Linhas(I) & vbCr)
        Next
        Texto.Append("E" & vbCr)
        Return Texto.ToString()
    End Function

    ''' <summary>Prints the sheet on the system's printer, or on the Argox printer when Argox.</summary>
    Public Sub Imprimir(Optional Argox As Boolean = False)
        Dim Linhas = Linhas_Folha()
        If Argox Then
            Impressora_Direta.Enviar(Impressora, "Folha de Despacho", Comandos_Argox(Linhas))
            Exit Sub
        End If
        Dim Modelo As New Modelo_Relatorio("Folha de Despacho")
        Modelo.Coluna("Texto", "")
        Relatorio.Abrir(Linhas.Select(Function(L) New With {.Texto = L}).ToList(), Modelo, True, Impressora:=Impressora)
    End Sub

End Class
