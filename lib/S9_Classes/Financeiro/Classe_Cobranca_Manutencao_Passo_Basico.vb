Imports JaltaRio_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' What every step of the collection screen has: the collection it belongs to (Controlador), the history typed for
''' the step and whether only the history is recorded (Gravar_Somente_Historico: the step is confirmed without
''' printing or sending anything).
''' </summary>
Public Class Classe_Cobranca_Manutencao_Passo_Basico
    Inherits BindableBase

    Private _Historico As String = ""
    Private _Gravar_Somente_Historico As Boolean

    Public Sub New(Controlador As Classe_Cobranca_Manutencao)
        Me.Controlador = Controlador
    End Sub

    ''' <summary>The collection whose accounts the step is taken on.</summary>
    Public ReadOnly Property Controlador As Classe_Cobranca_Manutencao

    Public Property Historico As String
        Get
            Return _Historico
        End Get
        Set(value As String)
            SetProperty(_Historico, value)
        End Set
    End Property

    Public Property Gravar_Somente_Historico As Boolean
        Get
            Return _Gravar_Somente_Historico
        End Get
        Set(value As Boolean)
            SetProperty(_Gravar_Somente_Historico, value)
        End Set
    End Property

    ''' <summary>Back to an empty step.</summary>
    Public Overridable Sub Limpar_Dados()
        Historico = ""
        Gravar_Somente_Historico = False
    End Sub

    ''' <summary>A step is recorded with its history.</summary>
    Public Sub Validar_Historico()
        If String.IsNullOrWhiteSpace(Historico) Then Throw New Campo_Obrigatorio_Branco("Histórico", "O campo 'Histórico' deve ser preenchido.")
    End Sub

    ''' <summary>Takes the step on the accounts chosen with the history typed, and opens their next step.</summary>
    Protected Function Concluir(Optional Historico_Padrao As String = "") As Task
        Dim Contas = Controlador.Contas_Selecionadas.ToList()
        Dim Texto = If(String.IsNullOrWhiteSpace(Historico), Historico_Padrao, Historico)
        Return Task.Run(Sub() Classe_Cobranca_Manutencao.Concluir_Passos(Contas, Texto))
    End Function

End Class
