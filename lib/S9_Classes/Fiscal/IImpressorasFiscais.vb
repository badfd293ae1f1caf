Imports S9_Ambiente.Enumerador

''' <summary>
''' A fiscal printer (ECF) as the sale screens and the fiscal menu drive it: its state, the coupon in progress, the
''' cash drawer and the data of its fiscal memory.
''' </summary>
Public Interface IImpressorasFiscais

    ''' <summary>The last state read from the printer.</summary>
    Property Estado_Impressora As Fiscal_Estado_ECF

    ''' <summary>The state as text, for messages.</summary>
    ReadOnly Property Estado_Impressora_Valor As String

    ''' <summary>Whether a fiscal coupon is open in the printer.</summary>
    ReadOnly Property Cupom_Aberto As Boolean

    ''' <summary>The counter of the last fiscal operation (COO).</summary>
    ReadOnly Property COO As Integer

    ReadOnly Property Data_Software_Basico As Date?

    ReadOnly Property MFD_Adicional As String

    ''' <summary>The printer's clock.</summary>
    ReadOnly Property Data_Hora As Date

    ''' <summary>Whether the printer answers; Exibir_Mensagem tells the user when it does not.</summary>
    Function Verifica_Comunicacao(Optional Exibir_Mensagem As Boolean = True) As Boolean

    Sub Abre_Gaveta()

    ''' <summary>Opens a fiscal coupon, naming the consumer (CPF/CNPJ, name, address) when they are given.</summary>
    Sub Abre_Cupom(CPF_CNPJ As String, Nome As String, Endereco As String)

    ''' <summary>
    ''' Registers an item on the open coupon: its code and description, its ICMS tax situation (CST/CSOSN) and rate,
    ''' which the printer's programmed rates take, its quantity, unit price and the discount on it (an amount).
    ''' </summary>
    Sub Vende_Item(Codigo As String, Descricao As String, Situacao_Tributaria As String, Aliquota As Decimal, Quantidade As Decimal, Valor_Unitario As Decimal, Desconto As Decimal)

    ''' <summary>Totals the open coupon with the discount (Desconto, an amount) on its subtotal.</summary>
    Sub Totaliza_Cupom(Desconto As Decimal)

    ''' <summary>Registers a payment of the totalled coupon in the form of payment named (as programmed in the printer).</summary>
    Sub Efetua_Forma_Pagamento(Forma As String, Valor As Decimal)

    ''' <summary>Closes the paid coupon with the message at its foot; True when the printer closed it.</summary>
    Function Fecha_Cupom(Mensagem As String) As Boolean

    ''' <summary>Cancels the open coupon, or the last one closed.</summary>
    Sub Cancela_Cupom()

    ''' <summary>Prints the fiscal memory reading of the dates or of the reductions (Z) given.</summary>
    Sub Leitura_Memoria_Fiscal(Tipo As Fiscal_Tipo_Imprime_MF, Data_Inicial As Date?, Data_Final As Date?, Reducao_Inicial As Integer, Reducao_Final As Integer)

    ''' <summary>Writes to Caminho the file of the fiscal memory (Arquivo) of the dates or counters (COO) given.</summary>
    Sub Gerar_Arquivo_Memoria(Arquivo As Fiscal_Tipo_Leitura_MF, Por_Data As Boolean, Data_Inicial As Date?, Data_Final As Date?, Inicial As Integer, Final As Integer, Caminho As String)

    ''' <summary>Writes to Caminho the mirror of the fiscal tape memory (MFD) of the dates given.</summary>
    Sub Gerar_Espelho_MFD(Data_Inicial As Date, Data_Final As Date, Caminho As String)

    ''' <summary>The printer's own data (state, maker, model, serial number), read from it.</summary>
    Function Dados_Configuracao() As Dados_Resposta_ECF

    ''' <summary>Prints the X reading (the day's totals so far, without closing the day).</summary>
    Sub Leitura_X()

    ''' <summary>Prints the lines in the management report Indice.</summary>
    Sub Imprime_Gerencial(Indice As Integer, Linhas As IEnumerable(Of String))

End Interface
