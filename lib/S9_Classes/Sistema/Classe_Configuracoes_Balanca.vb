Imports System.IO.Ports
Imports System.Text
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The checkout scale of this computer: its model, serial port and speed, kept per branch and computer as
''' settings (Classe_Configuracoes_Filtros). The scales answer the weight request (ENQ) with STX, the weight in grams
''' as five digits and ETX; instead of digits, I (unstable), N (negative) or S (overload).
''' </summary>
Public Class Classe_Configuracoes_Balanca
    Inherits Classe_Configuracoes_Filtros

    Private Const ENQ As Byte = &H5
    Private Const STX As Char = ChrW(&H2)
    Private Const ETX As Char = ChrW(&H3)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID, Filial_Atual_Ordem(), 0, "BALANCA_" & Environment.MachineName.ToUpper(), "", True)
    End Sub

    Private Shared Function Filial_Atual_Ordem() As Integer
        If Ambiente.Filial_Atual.Instancia Is Nothing Then Return 0
        Return CInt(Ambiente.Filial_Atual.Instancia.Ordem)
    End Function

    ''' <summary>The models of scale (all speak the same weight request).</summary>
    Public ReadOnly Property Modelos As String() = {"Toledo", "Elgin", "Filizola", "Urano"}

    ''' <summary>The serial ports of this computer.</summary>
    Public ReadOnly Property Portas As String()
        Get
            Return SerialPort.GetPortNames().OrderBy(Function(P) P).ToArray()
        End Get
    End Property

    ''' <summary>The speeds (bauds) a scale may use.</summary>
    Public ReadOnly Property Velocidades As Integer() = {2400, 4800, 9600, 19200}

    Public Property MODELO As String
        Get
            Return Valor_Campo_Tipado(NameOf(MODELO), "Toledo")
        End Get
        Set(value As String)
            Valor_Campo(NameOf(MODELO)) = value
        End Set
    End Property

    Public Property PORTA As String
        Get
            Return Valor_Campo_Tipado(NameOf(PORTA), "COM1")
        End Get
        Set(value As String)
            Valor_Campo(NameOf(PORTA)) = value
        End Set
    End Property

    Public Property VELOCIDADE As Integer
        Get
            Return Valor_Campo_Tipado(NameOf(VELOCIDADE), 9600)
        End Get
        Set(value As Integer)
            Valor_Campo(NameOf(VELOCIDADE)) = value
        End Set
    End Property

    ''' <summary>Writes the settings.</summary>
    Public Sub Gravar_Configuracoes()
        If String.IsNullOrWhiteSpace(PORTA) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Porta", "Escolha a porta da balança.")
        Gravar_Lista_Sync()
    End Sub

    ''' <summary>
    ''' Asks the scale for the weight on its port and returns it in kilograms. An unstable weight fails with an
    ''' ArithmeticException inside, so the caller may ask again.
    ''' </summary>
    Public Function Testar_Balanca() As Decimal
        Using Porta_Serial As New SerialPort(PORTA, VELOCIDADE, Parity.None, 8, StopBits.One) With {.ReadTimeout = 2000, .WriteTimeout = 2000, .Encoding = Encoding.ASCII}
            Porta_Serial.Open()
            Porta_Serial.DiscardInBuffer()
            Porta_Serial.Write({ENQ}, 0, 1)
            Dim Resposta As New StringBuilder
            Do
                Dim Caractere = ChrW(Porta_Serial.ReadChar())
                Resposta.Append(Caractere)
                If Caractere = ETX Then Exit Do
            Loop While Resposta.Length < 32
            Return Ler_Peso(Resposta.ToString())
        End Using
    End Function

    ''' <summary>The weight in kilograms of a scale's answer (STX, five digits in grams, ETX).</summary>
    Public Shared Function Ler_Peso(Resposta As String) As Decimal
        Dim Inicio = Resposta.IndexOf(STX), Fim = Resposta.IndexOf(ETX)
        If Inicio < 0 OrElse Fim <= Inicio + 1 Then Throw New InvalidOperationException("A balança não respondeu ao pedido de peso. Verifique a porta e a velocidade.")
        Dim Peso = Resposta.Substring(Inicio + 1, Fim - Inicio - 1).Trim()
        If Peso.All(Function(C) Char.IsDigit(C)) Then Return CDec(Peso) / 1000D
        Select Case Peso.FirstOrDefault()
            Case "I"c
                Throw New InvalidOperationException("O peso da balança está instável.", New ArithmeticException(Peso))
            Case "N"c
                Throw New InvalidOperationException("O peso da balança está negativo.")
            Case "S"c
                Throw New InvalidOperationException("O peso excede a capacidade da balança.")
        End Select
        Throw New InvalidOperationException("A balança respondeu um peso que não pôde ser lido: " & Peso, New ArithmeticException(Peso))
    End Function

End Class
