Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>The protest step of the collection: the accounts chosen are sent to protest (marked Protestado) and the step is taken with its history.</summary>
Public Class Classe_Cobranca_Manutencao_Passo_Protesto
    Inherits Classe_Cobranca_Manutencao_Passo_Basico

    Public Sub New(Controlador As Classe_Cobranca_Manutencao)
        MyBase.New(Controlador)
    End Sub

    ''' <summary>Marks the accounts chosen as protested and takes their step.</summary>
    Public Function Protestar() As Task
        Dim Contas = Controlador.Contas_Selecionadas.ToList()
        If Contas.Count = 0 Then Throw New Campo_Obrigatorio_Branco("Contas", "Selecione ao menos uma conta.")
        Dim Ordens = Contas.Select(Function(C) C.Ordem_Conta).Distinct().ToList()
        Dim Texto = If(String.IsNullOrWhiteSpace(Historico), "Enviada para protesto.", Historico)
        Return Task.Run(Sub()
                            Using Contexto = Classe_Cobranca_Manutencao.Conectar()
                                For Each Conta In Contexto.Set(Of Financeiro_Contas)().Where(Function(C) Ordens.Contains(C.Ordem)).ToList()
                                    Conta.Protestado = True
                                Next
                                Contexto.SaveChanges()
                            End Using
                            Classe_Cobranca_Manutencao.Concluir_Passos(Contas, Texto)
                        End Sub)
    End Function

End Class
