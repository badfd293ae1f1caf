Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>The holidays of a branch (table Feriados), which the calendars mark.</summary>
Public Class Classe_Feriados
    Inherits S9Classe_Dados(Of Feriados)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>Lists the branch's holidays from Data_Inicial to Data_Final, by date.</summary>
    Public Sub Pesquisar_Intervalo_Datas(Data_Inicial As Date, Data_Final As Date, Ordem_Filial As Integer)
        Dim Inicio = Data_Inicial.Date, Fim = Data_Final.Date.AddDays(1)
        Executa_Pesquisa(Contexto_Lista.Set(Of Feriados)().
                         Where(Function(F) F.Ordem_Filial = Ordem_Filial AndAlso F.Data_Feriado >= Inicio AndAlso F.Data_Feriado < Fim).
                         OrderBy(Function(F) F.Data_Feriado), 1, Sem_Rastreamento:=True)
    End Sub

End Class
