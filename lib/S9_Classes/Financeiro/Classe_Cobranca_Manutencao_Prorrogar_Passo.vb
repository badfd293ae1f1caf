Imports S9_Excecao.Excecoes.Validacao

''' <summary>Postponing the step of the accounts chosen: its new due date (Prorrogado_Para) with the history of why.</summary>
Public Class Classe_Cobranca_Manutencao_Prorrogar_Passo
    Inherits Classe_Cobranca_Manutencao_Passo_Basico

    Private _Prorrogado_Para As Date?

    Public Sub New(Controlador As Classe_Cobranca_Manutencao)
        MyBase.New(Controlador)
    End Sub

    ''' <summary>The step postponed (the account chosen).</summary>
    Public ReadOnly Property Passo As S9_Classe_Dados.View_Financeiro_Cobranca_Passos
        Get
            Return Controlador.Passo_Selecionado
        End Get
    End Property

    Public Property Prorrogado_Para As Date?
        Get
            Return _Prorrogado_Para
        End Get
        Set(value As Date?)
            SetProperty(_Prorrogado_Para, value)
        End Set
    End Property

    ''' <summary>Moves the due date of the open step of the accounts chosen to Prorrogado_Para (not before today), noting the history.</summary>
    Public Function Prorrogar() As Task
        Validar_Historico()
        If Not Prorrogado_Para.HasValue Then Throw New Campo_Obrigatorio_Branco("Prorrogado Para", "O campo 'Prorrogado Para' deve ser preenchido.")
        If Prorrogado_Para.Value.Date < Date.Today Then Throw New Campo_Incorreto("Prorrogado Para", "A data da prorrogação não pode ser anterior a hoje.")
        Dim Ordens = Controlador.Contas_Selecionadas.Select(Function(C) C.Ordem).ToList()
        Dim Data = Prorrogado_Para.Value.Date, Texto = Historico
        Return Task.Run(Sub()
                            Using Contexto = Classe_Cobranca_Manutencao.Conectar()
                                For Each Aberto In Contexto.Set(Of S9_Classe_Dados.View_Financeiro_Cobranca_Passos)().Where(Function(P) Ordens.Contains(P.Ordem) AndAlso Not P.Concluido).ToList()
                                    Aberto.Data_Prevista = Data
                                    Aberto.Historico = Texto
                                Next
                                Contexto.SaveChanges()
                            End Using
                        End Sub)
    End Function

End Class
