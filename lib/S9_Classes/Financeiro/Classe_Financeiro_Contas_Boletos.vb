Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados

''' <summary>
''' The receivable accounts of a movement's financial order (Pesquisar_Por_Ordem_Pai) with what their slips need:
''' each account's bank account, its bank and the bank's slip layout (Banco.Layout: Nothing when the bank's code is
''' not one of the banks whose slips are made; Banco.Layout.Layout: the bank account's slip layout, Nothing when not
''' set), and the account's bank instruction. Classe_Gera_Boletos makes the slips of its Lista (each row's Ordem).
''' </summary>
Public Class Classe_Financeiro_Contas_Boletos

    ''' <summary>An account with its bank account and bank.</summary>
    Public Class Conta_Boleto
        Public Property Ordem As Integer
        Public Property Conta As Financeiro_Contas
        Public Property Conta_Bancaria As Contas_Bancarias
        ''' <summary>The bank of the bank account; Nothing when the account has no bank account or its bank is not found.</summary>
        Public Property Banco As Banco_Boleto
        ''' <summary>The CNAB registration or electronic payment instruction of the account; Nothing when it has none (no account data holds one).</summary>
        Public Property Instrucao_Bancaria As Instrucao_Bancaria?
    End Class

    ''' <summary>A bank (table Bancos) with its slip layout.</summary>
    Public Class Banco_Boleto
        Public Property Dados As Bancos
        Public Property Layout As Layout_Boleto
    End Class

    ''' <summary>The slip layout of a bank: the bank whose slips are made and the layout chosen on the bank account.</summary>
    Public Class Layout_Boleto
        Public Property Banco As JaltaRio_Boletos.Bancos
        Public Property Layout As String
    End Class

    Public ReadOnly Property Lista As New List(Of Conta_Boleto)
    ''' <summary>The financial order whose accounts are in Lista.</summary>
    Public Property Ordem_Pai As Integer

    ''' <summary>Reads into Lista the receivable accounts of the financial order Ordem_Pai, by due date.</summary>
    Public Sub Pesquisar_Por_Ordem_Pai(Ordem_Pai As Integer)
        Me.Ordem_Pai = Ordem_Pai
        Lista.Clear()
        Dim Contas As New Classe_Financeiro_Contas_v2(Pagar_Receber.Receber, Tela_De_Origem.Movimento)
        Contas.Pesquisar_Por_Ordem_Pai(Ordem_Pai)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            For Each Conta In Contas.Lista.Cast(Of Financeiro_Contas)()
                Dim Ordem_Conta_Bancaria = Conta.Ordem_Conta_Bancaria
                Dim Conta_Bancaria = Contexto.Set(Of Contas_Bancarias)().FirstOrDefault(Function(C) C.Ordem = Ordem_Conta_Bancaria)
                Dim Linha As New Conta_Boleto With {.Ordem = Conta.Ordem, .Conta = Conta, .Conta_Bancaria = Conta_Bancaria}
                If Conta_Bancaria IsNot Nothing Then
                    Dim Ordem_Banco = Conta_Bancaria.Ordem_Banco
                    Dim Banco = Contexto.Set(Of Bancos)().FirstOrDefault(Function(B) B.Ordem = Ordem_Banco)
                    If Banco IsNot Nothing Then Linha.Banco = New Banco_Boleto With {.Dados = Banco, .Layout = Layout_Do_Banco(Banco, Conta_Bancaria)}
                End If
                Lista.Add(Linha)
            Next
        End Using
    End Sub

    ''' <summary>The slip layout of the bank when its code is one of the banks whose slips are made; else Nothing.</summary>
    Private Shared Function Layout_Do_Banco(Banco As Bancos, Conta_Bancaria As Contas_Bancarias) As Layout_Boleto
        Dim Codigo As Integer
        If Not Integer.TryParse(Banco.Codigo, Codigo) OrElse Not [Enum].IsDefined(GetType(JaltaRio_Boletos.Bancos), Codigo) Then Return Nothing
        Return New Layout_Boleto With {.Banco = CType(Codigo, JaltaRio_Boletos.Bancos),
                                       .Layout = If(String.IsNullOrWhiteSpace(Conta_Bancaria.Layout_Boleto), Nothing, Conta_Bancaria.Layout_Boleto)}
    End Function

    ''' <summary>
    ''' Records the CNAB remittance of the slip records Ids. The slip generator makes no CNAB records (Registro_Cnab
    ''' stays Nothing) and there is no remittance table, so nothing is recorded without records and a remittance with
    ''' records is refused.
    ''' </summary>
    Public Sub Gravar_Remessa(Ids As IEnumerable)
        If Ids Is Nothing OrElse Not Ids.Cast(Of Object)().Any() Then Exit Sub
        Throw New NotSupportedException("A remessa CNAB não é gerada: os boletos não têm registros CNAB.")
    End Sub

End Class
