Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The default cash register of an employee in a branch (table Funcionarios_Caixas_Padrao) and whether the employee
''' may change it (Permite_Alterar).
''' </summary>
Public Class Classe_Funcionarios_Caixas_Padrao
    Inherits S9Classe_Dados(Of Funcionarios_Caixas_Padrao)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>
    ''' Reads the default register of the employee in the branch (that register only, when Ordem_Caixa is given).
    ''' False when there is none; Linha is then a blank row with no register that lets the employee change it.
    ''' </summary>
    Public Overloads Function Acha1(Ordem_Funcionario As Integer, Ordem_Filial As Integer, Optional Ordem_Caixa As Integer = 0) As Boolean
        Dim Achou = MyBase.Acha1(Function(P) P.Ordem_Funcionario = Ordem_Funcionario AndAlso P.Ordem_Filial = Ordem_Filial AndAlso
                                             (Ordem_Caixa = 0 OrElse P.Ordem_Caixa = Ordem_Caixa), Nothing, True)
        If Not Achou Then Linha = New Funcionarios_Caixas_Padrao With {.Ordem_Funcionario = Ordem_Funcionario, .Ordem_Filial = Ordem_Filial, .Permite_Alterar = True}
        Return Achou
    End Function

End Class
