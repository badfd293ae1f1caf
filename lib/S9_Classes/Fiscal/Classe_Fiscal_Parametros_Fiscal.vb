Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>The fiscal parameters of this installation (table Parametros_Fiscal): its cash register, TEF and printer data.</summary>
Public Class Classe_Fiscal_Parametros_Fiscal
    Inherits S9Classe_Dados(Of Parametros_Fiscal)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The cash register of the fiscal printer is required (Campo_Obrigatorio_Branco "Caixa").</summary>
    Public Overrides Sub Gravar_Linha()
        If Linha.Caixa_ECF = 0 Then Throw New Campo_Obrigatorio_Branco("Caixa", "Informe o caixa da impressora fiscal.")
        MyBase.Gravar_Linha()
        ' Written, they are the installation's parameters, which the screen opened again reads.
        Ambiente.Fiscal.Geral.Instancia.Ordem_Parametros_Fiscal = Linha.Ordem
    End Sub

    ''' <summary>New parameters (an installation with none written yet) are of the current branch.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Ordem_Filial = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
    End Sub

End Class
