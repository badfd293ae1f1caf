Imports System.Xml.Linq
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador

''' <summary>
''' STAND-IN for the fiscal printer (ECF) driver, which is a device with its maker's communication library and is not
''' part of this program. It stands for a plain fiscal printer attached to this computer: it answers (Livre), opens a
''' coupon, takes its items, total, discount and payments, closes it with the next counter (COO) or cancels it, prints
''' the X reading, the management reports and the fiscal memory reading, and writes the MF / MFD files and the mirror of
''' the MFD with the documents it printed in the range asked. What it prints is its tape (the MFD): each document with
''' its COO, date and lines, kept with its serial number in the file Impressora_Fiscal.xml beside the program, so its
''' counters go on from one start of the program to the next. Its clock is the computer's; it has no drawer to open.
''' </summary>
Public Class Impressora_Fiscal
    Implements IImpressorasFiscais

    Private Shared _Instancia As IImpressorasFiscais

    ''' <summary>The fiscal printer of this computer.</summary>
    Public Shared Property Instancia As IImpressorasFiscais
        Get
            If _Instancia Is Nothing Then _Instancia = New Impressora_Fiscal
            Return _Instancia
        End Get
        Set(value As IImpressorasFiscais)
            _Instancia = value
        End Set
    End Property

    ''' <summary>Whether this computer's fiscal parameters name a printer (not a register-only installation).</summary>
    Public Shared ReadOnly Property Configurado As Boolean
        Get
            Return Ambiente.Fiscal.Geral.Instancia.Ordem_Parametros_Fiscal <> 0 AndAlso Not Ambiente.Fiscal.Geral.Instancia.Somente_Cadastro
        End Get
    End Property

    Private ReadOnly _Arquivo As String = IO.Path.Combine(Ambiente.Sistema.StartUpPath, "Impressora_Fiscal.xml")
    ''' <summary>The printer's memory: its serial number, the date of its basic software and the documents printed.</summary>
    Private ReadOnly _Memoria As XElement

    Public Sub New()
        _Memoria = If(IO.File.Exists(_Arquivo), XElement.Load(_Arquivo),
                      New XElement("Impressora_Fiscal", New XAttribute("Numero_Serie", "ECF" & New Random().Next(100000000, 999999999)), New XAttribute("Data", Date.Today)))
        ' Kept at once, so the printer is the same one from its first start on.
        If Not IO.File.Exists(_Arquivo) Then Gravar()
    End Sub

    Public Property Estado_Impressora As Fiscal_Estado_ECF = Fiscal_Estado_ECF.Livre Implements IImpressorasFiscais.Estado_Impressora

    Public ReadOnly Property Estado_Impressora_Valor As String Implements IImpressorasFiscais.Estado_Impressora_Valor
        Get
            Return Estado_Impressora.ToString().Replace("_", " ")
        End Get
    End Property

    Public ReadOnly Property Cupom_Aberto As Boolean Implements IImpressorasFiscais.Cupom_Aberto
        Get
            Return Cupom() IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property COO As Integer Implements IImpressorasFiscais.COO
        Get
            Return Documentos.Count()
        End Get
    End Property

    Public ReadOnly Property Data_Software_Basico As Date? Implements IImpressorasFiscais.Data_Software_Basico
        Get
            Return CType(_Memoria.Attribute("Data"), Date)
        End Get
    End Property

    ''' <summary>The printer has no additional fiscal memory.</summary>
    Public ReadOnly Property MFD_Adicional As String Implements IImpressorasFiscais.MFD_Adicional
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property Data_Hora As Date Implements IImpressorasFiscais.Data_Hora
        Get
            Return Date.Now
        End Get
    End Property

    Public Function Verifica_Comunicacao(Optional Exibir_Mensagem As Boolean = True) As Boolean Implements IImpressorasFiscais.Verifica_Comunicacao
        Estado_Impressora = Fiscal_Estado_ECF.Livre
        Return True
    End Function

    Public Sub Abre_Gaveta() Implements IImpressorasFiscais.Abre_Gaveta
    End Sub

    ''' <summary>The documents printed, in the order of their COO (the first is 1).</summary>
    Private ReadOnly Property Documentos As IEnumerable(Of XElement)
        Get
            Return _Memoria.Elements("Documento")
        End Get
    End Property

    ''' <summary>The coupon open (the last document, a coupon neither closed nor cancelled), or Nothing.</summary>
    Private Function Cupom() As XElement
        Dim Ultimo = Documentos.LastOrDefault()
        Return If(Ultimo IsNot Nothing AndAlso Ultimo.@Tipo = "CF" AndAlso (Ultimo.@Situacao = "Aberto" OrElse Ultimo.@Situacao = "Totalizado"), Ultimo, Nothing)
    End Function

    ''' <summary>The coupon open in the situation given (Aberto: taking items; Totalizado: taking payments); the printer refuses otherwise.</summary>
    Private Function Cupom_Na_Situacao(Situacao As String) As XElement
        Dim Aberto = Cupom()
        If Aberto Is Nothing Then Throw New ImpressoraFiscalException("Não há cupom fiscal aberto na impressora.")
        If Aberto.@Situacao <> Situacao Then Throw New ImpressoraFiscalException("O cupom fiscal " & If(Situacao = "Aberto", "já foi", "não foi") & " totalizado.")
        Return Aberto
    End Function

    Private Shared Function Quantia(Documento As XElement, Nome As String) As Decimal
        Return CType(Documento.Attribute(Nome), Decimal)
    End Function

    Private Shared Function Data(Documento As XElement) As Date
        Return CType(Documento.Attribute("Data"), Date)
    End Function

    ''' <summary>The documents printed on the days from Inicio to Fim.</summary>
    Private Function Do_Periodo(Inicio As Date, Fim As Date) As IEnumerable(Of XElement)
        Return Documentos.Where(Function(D) Data(D).Date >= Inicio.Date AndAlso Data(D).Date <= Fim.Date)
    End Function

    ''' <summary>Prints a document of the kind given with its lines, with the next COO and the computer's date and time.</summary>
    Private Function Imprimir(Tipo As String, Linhas As IEnumerable(Of String)) As XElement
        Dim Documento As New XElement("Documento", New XAttribute("COO", COO + 1), New XAttribute("Tipo", Tipo), New XAttribute("Data", Date.Now),
                                      Linhas.Select(Function(L) New XElement("Linha", L)))
        _Memoria.Add(Documento)
        Return Documento
    End Function

    ''' <summary>Keeps the memory in its file.</summary>
    Private Sub Gravar()
        _Memoria.Save(_Arquivo)
    End Sub

    Public Sub Abre_Cupom(CPF_CNPJ As String, Nome As String, Endereco As String) Implements IImpressorasFiscais.Abre_Cupom
        If Cupom_Aberto Then Throw New ImpressoraFiscalException("Já há um cupom fiscal aberto na impressora (COO " & COO & ").")
        Dim Consumidor = {"CPF/CNPJ consumidor: " & CPF_CNPJ, "Nome: " & Nome, "Endereço: " & Endereco}.Where(Function(L) Not L.EndsWith(": "))
        Imprimir("CF", {"CUPOM FISCAL"}.Concat(Consumidor)).Add(New XAttribute("Situacao", "Aberto"), New XAttribute("Itens", 0), New XAttribute("Subtotal", 0D))
        Gravar()
    End Sub

    Public Sub Vende_Item(Codigo As String, Descricao As String, Situacao_Tributaria As String, Aliquota As Decimal, Quantidade As Decimal, Valor_Unitario As Decimal, Desconto As Decimal) Implements IImpressorasFiscais.Vende_Item
        Dim Aberto = Cupom_Na_Situacao("Aberto")
        If Quantidade <= 0 OrElse Valor_Unitario < 0 Then Throw New ImpressoraFiscalException("Quantidade ou valor inválido do item " & Codigo & ".")
        Dim Total As Decimal = Math.Round(Quantidade * Valor_Unitario, 2, MidpointRounding.AwayFromZero) - Desconto
        Dim Item As Integer = CInt(Aberto.@Itens) + 1
        Aberto.Add(New XElement("Linha", Item.ToString("000") & " " & Codigo & " " & Descricao & " " & Quantidade.ToString("N3") & " x " & Valor_Unitario.ToString("N2") &
                                If(Desconto > 0, " desc. " & Desconto.ToString("N2"), "") & " " & Situacao_Tributaria & " " & Aliquota.ToString("N2") & "% " & Total.ToString("N2")))
        Aberto.SetAttributeValue("Itens", Item)
        Aberto.SetAttributeValue("Subtotal", Quantia(Aberto, "Subtotal") + Total)
        Gravar()
    End Sub

    Public Sub Totaliza_Cupom(Desconto As Decimal) Implements IImpressorasFiscais.Totaliza_Cupom
        Dim Aberto = Cupom_Na_Situacao("Aberto")
        If CInt(Aberto.@Itens) = 0 Then Throw New ImpressoraFiscalException("O cupom fiscal não tem itens.")
        Dim Total As Decimal = Quantia(Aberto, "Subtotal") - Desconto
        Aberto.Add(New XElement("Linha", "SUBTOTAL R$ " & Quantia(Aberto, "Subtotal").ToString("N2")), New XElement("Linha", "DESCONTO R$ " & Desconto.ToString("N2")),
                   New XElement("Linha", "TOTAL R$ " & Total.ToString("N2")))
        Aberto.Add(New XAttribute("Total", Total), New XAttribute("Pago", 0D))
        Aberto.SetAttributeValue("Situacao", "Totalizado")
        Gravar()
    End Sub

    Public Sub Efetua_Forma_Pagamento(Forma As String, Valor As Decimal) Implements IImpressorasFiscais.Efetua_Forma_Pagamento
        Dim Totalizado = Cupom_Na_Situacao("Totalizado")
        Totalizado.Add(New XElement("Linha", Forma & " R$ " & Valor.ToString("N2")))
        Totalizado.SetAttributeValue("Pago", Quantia(Totalizado, "Pago") + Valor)
        Gravar()
    End Sub

    ''' <summary>Closes the coupon once its payments reach its total (the change printed); False, the coupon left open, before.</summary>
    Public Function Fecha_Cupom(Mensagem As String) As Boolean Implements IImpressorasFiscais.Fecha_Cupom
        Dim Totalizado = Cupom_Na_Situacao("Totalizado")
        Dim Troco As Decimal = Quantia(Totalizado, "Pago") - Quantia(Totalizado, "Total")
        If Troco < 0 Then Return False
        Totalizado.Add(New XElement("Linha", "TROCO R$ " & Troco.ToString("N2")), If(Mensagem, "").Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(L) New XElement("Linha", L)))
        Totalizado.SetAttributeValue("Situacao", "Fechado")
        Gravar()
        Return True
    End Function

    ''' <summary>Cancels the coupon open, or the last one closed when it is the last document printed.</summary>
    Public Sub Cancela_Cupom() Implements IImpressorasFiscais.Cancela_Cupom
        Dim Ultimo = Documentos.LastOrDefault()
        If Ultimo Is Nothing OrElse Ultimo.@Tipo <> "CF" OrElse Ultimo.@Situacao = "Cancelado" Then Throw New ImpressoraFiscalException("O último documento da impressora não é um cupom fiscal que se possa cancelar.")
        Ultimo.Add(New XElement("Linha", "CUPOM FISCAL CANCELADO"))
        Ultimo.SetAttributeValue("Situacao", "Cancelado")
        Gravar()
    End Sub

    ''' <summary>The lines of the coupons of the days given: how many were closed and cancelled, and their totals.</summary>
    Private Function Totais(Inicio As Date, Fim As Date) As IEnumerable(Of String)
        Dim Cupons = Do_Periodo(Inicio, Fim).Where(Function(D) D.@Tipo = "CF").ToList()
        Return {"Fechado", "Cancelado"}.Select(Function(Situacao)
                                                  Dim Deles = Cupons.Where(Function(D) D.@Situacao = Situacao).ToList()
                                                  Return "Cupons " & Situacao.ToLower() & "s: " & Deles.Count & ", R$ " & Deles.Sum(Function(D) Quantia(D, If(D.Attribute("Total") Is Nothing, "Subtotal", "Total"))).ToString("N2")
                                              End Function)
    End Function

    Public Sub Leitura_X() Implements IImpressorasFiscais.Leitura_X
        Imprimir("LX", {"LEITURA X " & Date.Today.ToString("dd/MM/yyyy")}.Concat(Totais(Date.Today, Date.Today)))
        Gravar()
    End Sub

    Public Sub Imprime_Gerencial(Indice As Integer, Linhas As IEnumerable(Of String)) Implements IImpressorasFiscais.Imprime_Gerencial
        Imprimir("RG", {"RELATÓRIO GERENCIAL " & Indice}.Concat(Linhas))
        Gravar()
    End Sub

    ''' <summary>Prints the reading of the dates given; the printer has made no reduction Z, so none can be read by reductions.</summary>
    Public Sub Leitura_Memoria_Fiscal(Tipo As Fiscal_Tipo_Imprime_MF, Data_Inicial As Date?, Data_Final As Date?, Reducao_Inicial As Integer, Reducao_Final As Integer) Implements IImpressorasFiscais.Leitura_Memoria_Fiscal
        If Not Data_Inicial.HasValue Then Throw New ImpressoraFiscalException("A memória fiscal não tem reduções Z de " & Reducao_Inicial & " a " & Reducao_Final & ".")
        Imprimir("LMF", {"LEITURA DA MEMÓRIA FISCAL " & Tipo.ToString(), Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")}.
                            Concat(Totais(Data_Inicial.Value, Data_Final.Value)))
        Gravar()
    End Sub

    ''' <summary>Writes the documents of the dates, or of the COOs (none given: all of them), as printed.</summary>
    Public Sub Gerar_Arquivo_Memoria(Arquivo As Fiscal_Tipo_Leitura_MF, Por_Data As Boolean, Data_Inicial As Date?, Data_Final As Date?, Inicial As Integer, Final As Integer, Caminho As String) Implements IImpressorasFiscais.Gerar_Arquivo_Memoria
        Dim Numero = Function(D As XElement) CInt(D.@COO)
        Escrever(Caminho, "Arquivo " & Arquivo.ToString(), If(Por_Data, Do_Periodo(Data_Inicial.Value, Data_Final.Value),
                                                              Documentos.Where(Function(D) (Inicial = 0 AndAlso Final = 0) OrElse (Numero(D) >= Inicial AndAlso Numero(D) <= Final))))
    End Sub

    Public Sub Gerar_Espelho_MFD(Data_Inicial As Date, Data_Final As Date, Caminho As String) Implements IImpressorasFiscais.Gerar_Espelho_MFD
        Escrever(Caminho, "Espelho da MFD", Do_Periodo(Data_Inicial, Data_Final))
    End Sub

    Private Sub Escrever(Caminho As String, Titulo As String, Escolhidos As IEnumerable(Of XElement))
        Dim Linhas As New List(Of String) From {Titulo & " - ECF " & _Memoria.@Numero_Serie}
        For Each Documento In Escolhidos
            Linhas.Add("COO " & CInt(Documento.@COO).ToString("000000") & " " & Data(Documento).ToString("dd/MM/yyyy HH:mm:ss"))
            Linhas.AddRange(Documento.Elements("Linha").Select(Function(L) L.Value))
        Next
        IO.File.WriteAllLines(Caminho, Linhas)
    End Sub

    ''' <summary>The printer's serial number and the state it was fiscalised in, its branch's (it tells no maker or model).</summary>
    Public Function Dados_Configuracao() As Dados_Resposta_ECF Implements IImpressorasFiscais.Dados_Configuracao
        Return New Dados_Resposta_ECF With {.Numero_Serie = _Memoria.@Numero_Serie, .Estado = CStr(Ambiente.Filial_Atual.Instancia.UF)}
    End Function

End Class
