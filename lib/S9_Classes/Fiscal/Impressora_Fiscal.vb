Imports S9_Ambiente
Imports S9_Ambiente.Enumerador

''' <summary>
''' STAND-IN for the fiscal printer (ECF) driver, which is a device with its maker's communication library and is not
''' part of this program. It stands for a computer with no fiscal printer attached: the printer never answers
''' (SEM_COMUNICACAO), no coupon is ever open, and every command that needs the device raises ImpressoraFiscalException.
''' The screens take their "printer without communication" paths with it.
''' </summary>
Public Class Impressora_Fiscal
    Implements IImpressorasFiscais

    Private Const SEM_IMPRESSORA As String = "A impressora fiscal não está respondendo (sem comunicação)."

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

    Public Property Estado_Impressora As Fiscal_Estado_ECF = Fiscal_Estado_ECF.SEM_COMUNICACAO Implements IImpressorasFiscais.Estado_Impressora

    Public ReadOnly Property Estado_Impressora_Valor As String Implements IImpressorasFiscais.Estado_Impressora_Valor
        Get
            Return Estado_Impressora.ToString().Replace("_", " ")
        End Get
    End Property

    Public ReadOnly Property Cupom_Aberto As Boolean Implements IImpressorasFiscais.Cupom_Aberto
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property COO As Integer Implements IImpressorasFiscais.COO
        Get
            Throw New ImpressoraFiscalException(SEM_IMPRESSORA)
        End Get
    End Property

    Public ReadOnly Property Data_Software_Basico As Date? Implements IImpressorasFiscais.Data_Software_Basico
        Get
            Throw New ImpressoraFiscalException(SEM_IMPRESSORA)
        End Get
    End Property

    Public ReadOnly Property MFD_Adicional As String Implements IImpressorasFiscais.MFD_Adicional
        Get
            Throw New ImpressoraFiscalException(SEM_IMPRESSORA)
        End Get
    End Property

    Public ReadOnly Property Data_Hora As Date Implements IImpressorasFiscais.Data_Hora
        Get
            Throw New ImpressoraFiscalException(SEM_IMPRESSORA)
        End Get
    End Property

    Public Function Verifica_Comunicacao(Optional Exibir_Mensagem As Boolean = True) As Boolean Implements IImpressorasFiscais.Verifica_Comunicacao
        Estado_Impressora = Fiscal_Estado_ECF.SEM_COMUNICACAO
        If Exibir_Mensagem Then S9_Funcoes.Dialogo_Modal.Mostrar("Impressora Fiscal", SEM_IMPRESSORA, Nothing)
        Return False
    End Function

    Public Sub Abre_Gaveta() Implements IImpressorasFiscais.Abre_Gaveta
        Throw New ImpressoraFiscalException(SEM_IMPRESSORA)
    End Sub

    Public Sub Abre_Cupom(CPF_CNPJ As String, Nome As String, Endereco As String) Implements IImpressorasFiscais.Abre_Cupom
        Throw New ImpressoraFiscalException(SEM_IMPRESSORA)
    End Sub

    Public Sub Vende_Item(Codigo As String, Descricao As String, Situacao_Tributaria As String, Aliquota As Decimal, Quantidade As Decimal, Valor_Unitario As Decimal, Desconto As Decimal) Implements IImpressorasFiscais.Vende_Item
        Throw New ImpressoraFiscalException(SEM_IMPRESSORA)
    End Sub

    Public Sub Totaliza_Cupom(Desconto As Decimal) Implements IImpressorasFiscais.Totaliza_Cupom
        Throw New ImpressoraFiscalException(SEM_IMPRESSORA)
    End Sub

    Public Sub Efetua_Forma_Pagamento(Forma As String, Valor As Decimal) Implements IImpressorasFiscais.Efetua_Forma_Pagamento
        Throw New ImpressoraFiscalException(SEM_IMPRESSORA)
    End Sub

    Public Function Fecha_Cupom(Mensagem As String) As Boolean Implements IImpressorasFiscais.Fecha_Cupom
        Throw New ImpressoraFiscalException(SEM_IMPRESSORA)
    End Function

    Public Sub Cancela_Cupom() Implements IImpressorasFiscais.Cancela_Cupom
        Throw New ImpressoraFiscalException(SEM_IMPRESSORA)
    End Sub

    Public Sub Leitura_Memoria_Fiscal(Tipo As Fiscal_Tipo_Imprime_MF, Data_Inicial As Date?, Data_Final As Date?, Reducao_Inicial As Integer, Reducao_Final As Integer) Implements IImpressorasFiscais.Leitura_Memoria_Fiscal
        Throw New ImpressoraFiscalException(SEM_IMPRESSORA)
    End Sub

    Public Sub Gerar_Arquivo_Memoria(Arquivo As Fiscal_Tipo_Leitura_MF, Por_Data As Boolean, Data_Inicial As Date?, Data_Final As Date?, Inicial As Integer, Final As Integer, Caminho As String) Implements IImpressorasFiscais.Gerar_Arquivo_Memoria
        Throw New ImpressoraFiscalException(SEM_IMPRESSORA)
    End Sub

    Public Sub Gerar_Espelho_MFD(Data_Inicial As Date, Data_Final As Date, Caminho As String) Implements IImpressorasFiscais.Gerar_Espelho_MFD
        Throw New ImpressoraFiscalException(SEM_IMPRESSORA)
    End Sub

    Public Function Dados_Configuracao() As Dados_Resposta_ECF Implements IImpressorasFiscais.Dados_Configuracao
        Throw New ImpressoraFiscalException(SEM_IMPRESSORA)
    End Function

    Public Sub Leitura_X() Implements IImpressorasFiscais.Leitura_X
        Throw New ImpressoraFiscalException(SEM_IMPRESSORA)
    End Sub

    Public Sub Imprime_Gerencial(Indice As Integer, Linhas As IEnumerable(Of String)) Implements IImpressorasFiscais.Imprime_Gerencial
        Throw New ImpressoraFiscalException(SEM_IMPRESSORA)
    End Sub

End Class
