Imports S9_Ambiente

''' <summary>
''' The letter step of the collection (warning letter or statement): the letter configured for the step (Titulo,
''' Mensagem_Carta, margins), printed for the customer with the accounts chosen, and the step taken.
''' </summary>
Public Class Classe_Cobranca_Manutencao_Passo_Carta
    Inherits Classe_Cobranca_Manutencao_Passo_Basico

    Public Enum Tipo_Carta_Cobranca
        Carta_Aviso
        Carta_Extrato
    End Enum

    Private _Tipo_Carta As Tipo_Carta_Cobranca
    Private _Titulo As String = ""
    Private _Mensagem_Carta As String = ""
    Private _Margem_Superior As Decimal
    Private _Margem_Inferior As Decimal

    Public Sub New(Controlador As Classe_Cobranca_Manutencao)
        MyBase.New(Controlador)
    End Sub

    Public Property Tipo_Carta As Tipo_Carta_Cobranca
        Get
            Return _Tipo_Carta
        End Get
        Set(value As Tipo_Carta_Cobranca)
            SetProperty(_Tipo_Carta, value)
        End Set
    End Property

    Public Property Titulo As String
        Get
            Return _Titulo
        End Get
        Set(value As String)
            SetProperty(_Titulo, value)
        End Set
    End Property

    Public Property Mensagem_Carta As String
        Get
            Return _Mensagem_Carta
        End Get
        Set(value As String)
            SetProperty(_Mensagem_Carta, value)
        End Set
    End Property

    Public Property Margem_Superior As Decimal
        Get
            Return _Margem_Superior
        End Get
        Set(value As Decimal)
            SetProperty(_Margem_Superior, value)
        End Set
    End Property

    Public Property Margem_Inferior As Decimal
        Get
            Return _Margem_Inferior
        End Get
        Set(value As Decimal)
            SetProperty(_Margem_Inferior, value)
        End Set
    End Property

    ''' <summary>
    ''' Prints the letter (Mostrar_Carta) for the accounts chosen, one page per customer, then takes the step.
    ''' True when the step was taken.
    ''' </summary>
    Public Async Function Executar_Passo(Mostrar_Carta As Boolean) As Task(Of Boolean)
        Dim Contas = Controlador.Contas_Selecionadas.ToList()
        If Contas.Count = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Contas", "Selecione ao menos uma conta.")
        If Mostrar_Carta Then Imprimir(Contas)
        Await Concluir(If(Tipo_Carta = Tipo_Carta_Cobranca.Carta_Extrato, "Extrato impresso.", "Carta de aviso impressa."))
        Return True
    End Function

    Private Sub Imprimir(Contas As List(Of S9_Classe_Dados.View_Financeiro_Cobranca_Passos))
        Dim Layout As New Modelo_Relatorio(If(String.IsNullOrWhiteSpace(Titulo), If(Tipo_Carta = Tipo_Carta_Cobranca.Carta_Extrato, "Extrato de Contas", "Aviso de Cobrança"), Titulo))
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = If(Mensagem_Carta, "")})
        Layout.Campo_Grupo = "Nome_Cliente"
        Layout.Quebrar_Pagina = True
        Layout.Coluna("Descricao", "Conta").Coluna("Data_Vencimento", "Vencimento", "dd/MM/yyyy").Coluna("Valor_Base", "Valor", "N2", True)
        Relatorio.Abrir(Contas.OrderBy(Function(C) C.Nome_Cliente).ThenBy(Function(C) C.Data_Vencimento).ToList(), Layout)
    End Sub

End Class
