Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The Corporate Plus release of the installation (table Liberacao, the row with Ordem 1): its five-part code and
''' expiry, informed on the Corporate Plus release screen.
''' </summary>
Public Class Classe_Liberacao
    Inherits S9Classe_Dados(Of Liberacao)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>Reads the release row; Acha1(1) leaves a new one to fill when there is none yet.</summary>
    Public Overrides Function Acha1(Ordem As Long, Optional Incluir As String() = Nothing, Optional Novo_Contexto As Boolean = False) As Boolean
        If MyBase.Acha1(Ordem, Incluir, Novo_Contexto) Then Return True
        Nova_Linha()
        Linha.Ordem = CInt(Ordem)
        Return False
    End Function

    ''' <summary>
    ''' Saves the release informed after checking it: every part filled (Campo_Obrigatorio_Branco "Liberação N") and the
    ''' code with its expiry confirmed by the licence server (Campo_Incorreto "Liberação ou Data de Validade").
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        Dim Partes = {Linha.Liberacao1, Linha.Liberacao2, Linha.Liberacao3, Linha.Liberacao4, Linha.Liberacao5}
        For i = 0 To Partes.Length - 1
            If String.IsNullOrWhiteSpace(Partes(i)) Then Throw New Campo_Obrigatorio_Branco("Liberação " & (i + 1))
        Next
        Linha.Liberacao_Completa = String.Concat(Partes).ToUpper()
        Dim Validade = If(Linha.Data_Validade.HasValue, Linha.Data_Validade.Value.ToString("yyyyMMdd"), "")
        If Not Servidor_Licencas.Confirmar(Ambiente.Sistema.NIS, Validade, Linha.Liberacao_Completa) Then
            Throw New Campo_Incorreto("Liberação ou Data de Validade", "Código de liberação ou data de validade inválidos.")
        End If
        MyBase.Gravar_Linha()
    End Sub

End Class
