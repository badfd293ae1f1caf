Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados

''' <summary>
''' The receivable accounts of a movement's financial order (Pesquisar_Por_Ordem_Pai) with what their slips need:
''' each account's bank account, its bank and the bank's slip layout (Banco.Layout: Nothing when the bank's code is
''' not one of the banks whose slips are made; Banco.Layout.Layout: the bank account's slip layout, Nothing when not
''' set), and the account's bank instruction. Classe_Gera_Boletos makes the slips of its Lista (each row's Ordem);
''' Gravar_Remessa sends the CNAB records of those slips to the bank in a remittance file.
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

    ''' <summary>Records the CNAB remittance of the slips' records Ids (Enviar_Remessa).</summary>
    Public Sub Gravar_Remessa(Ids As IEnumerable)
        Enviar_Remessa(Ids, Nothing)
    End Sub

    ''' <summary>The folder the remittance files are written in (beside the program).</summary>
    Public Shared ReadOnly Property Pasta_Remessa As String
        Get
            Return IO.Path.Combine(Ambiente.Sistema.StartUpPath, "Remessa_CNAB")
        End Get
    End Property

    ''' <summary>
    ''' Records the CNAB remittance of the records Ids (Financeiro_Contas_Cnab.OID) in the database Conexao (the
    ''' program's when Nothing), by bank account: the records not sent yet join the remittance of the other records
    ''' given when those were sent in one (a generation sends its slips as they are made), else they make the account's
    ''' next remittance. The remittance's file (Remessa_Cnab, in the account's layout, of all its records' slips as the
    ''' generator makes them) is written again in Pasta_Remessa, and each record keeps the remittance's number, file
    ''' and day.
    ''' </summary>
    Public Shared Sub Enviar_Remessa(Ids As IEnumerable, Conexao As String)
        Dim Ordens = If(Ids, New List(Of Integer)).Cast(Of Object)().Select(Function(I) CInt(I)).Distinct().ToList()
        If Ordens.Count = 0 Then Exit Sub
        Using Contexto = S9DbContext.Conectar(If(Conexao, Ambiente.Banco_Dados.Conexao_Shop9), Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Registros = Contexto.Set(Of Financeiro_Contas_Cnab)()
            For Each Grupo In Registros.Where(Function(R) Ordens.Contains(R.Ordem)).ToList().GroupBy(Function(R) R.Ordem_Conta_Bancaria)
                Dim Pendentes = Grupo.Where(Function(R) R.Numero_Remessa = 0).ToList()
                If Pendentes.Count = 0 Then Continue For
                Dim Ordem_Conta_Bancaria = Grupo.Key
                Dim Enviado = Grupo.Where(Function(R) R.Numero_Remessa <> 0).OrderByDescending(Function(R) R.Numero_Remessa).FirstOrDefault()
                Dim Numero = If(Enviado Is Nothing, If(Registros.Where(Function(R) R.Ordem_Conta_Bancaria = Ordem_Conta_Bancaria).Max(Function(R) CType(R.Numero_Remessa, Integer?)), 0) + 1, Enviado.Numero_Remessa)
                Dim Data = If(Enviado Is Nothing, Date.Now, If(Enviado.Data_Remessa, Date.Now))
                Dim Da_Remessa = Registros.Where(Function(R) R.Ordem_Conta_Bancaria = Ordem_Conta_Bancaria AndAlso R.Numero_Remessa = Numero).ToList().
                    Concat(Pendentes).Distinct().OrderBy(Function(R) R.Ordem).ToList()
                Dim Conta_Bancaria = Contexto.Set(Of Contas_Bancarias)().First(Function(C) C.Ordem = Ordem_Conta_Bancaria)
                Dim Ordem_Banco = Conta_Bancaria.Ordem_Banco
                Dim Layout = Layout_Do_Banco(Contexto.Set(Of Bancos)().First(Function(B) B.Ordem = Ordem_Banco), Conta_Bancaria)
                If Layout Is Nothing Then Throw New InvalidOperationException("O banco da conta bancária " & Conta_Bancaria.Nome & " não emite boletos.")
                Dim Boletos = Da_Remessa.Select(Function(R) Boleto_Do_Registro(Contexto, R, Conta_Bancaria, Layout.Banco)).ToList()
                IO.Directory.CreateDirectory(Pasta_Remessa)
                Dim Arquivo = IO.Path.Combine(Pasta_Remessa, "CB" & Conta_Bancaria.Codigo & "_" & Numero.ToString("000000") & ".REM")
                Dim Linhas = JaltaRio_Boletos.Remessa_Cnab.Linhas(Conta_Bancaria.Layout_Cnab, Numero, Data, Boletos)
                IO.File.WriteAllText(Arquivo, String.Join(vbCrLf, Linhas) & vbCrLf, System.Text.Encoding.ASCII)
                For Each Registro In Pendentes
                    Registro.Numero_Remessa = Numero
                    Registro.Arquivo_Remessa = Arquivo
                    Registro.Data_Remessa = Data
                Next
            Next
            Contexto.SaveChanges()
        End Using
    End Sub

    ''' <summary>The slip of a record's account at the bank given, as the generator makes it (Classe_Gera_Boletos.Montar_Boleto).</summary>
    Private Shared Function Boleto_Do_Registro(Contexto As S9DbContext, Registro As Financeiro_Contas_Cnab, Conta_Bancaria As Contas_Bancarias,
                                               Banco As JaltaRio_Boletos.Bancos) As JaltaRio_Boletos.Boleto
        Dim Ordem_Conta = Registro.Ordem_Financeiro_Contas
        Dim Conta = Contexto.Set(Of Financeiro_Contas)().AsNoTracking().First(Function(C) C.Ordem = Ordem_Conta)
        Dim Filial = Contexto.Set(Of Filiais)().AsNoTracking().FirstOrDefault(Function(F) F.Ordem = Conta.Ordem_Filial)
        Dim Cliente = Contexto.Set(Of Cli_For)().AsNoTracking().First(Function(C) C.Ordem = Conta.Ordem_Cli_For)
        Dim Slip = Classe_Gera_Boletos.Montar_Boleto(Banco, Conta, Conta_Bancaria, Filial, Cliente, "")
        Slip.Calcular_Codigo_de_Barras()
        Return Slip
    End Function

    ''' <summary>The file of the CNAB remittance the account Ordem_Conta's slip was last sent in ("" when it was not sent).</summary>
    Public Shared Function Arquivo_Remessa(Ordem_Conta As Integer) As String
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Return If(Contexto.Set(Of Financeiro_Contas_Cnab)().Where(Function(R) R.Ordem_Financeiro_Contas = Ordem_Conta AndAlso R.Numero_Remessa <> 0).
                      OrderByDescending(Function(R) R.Ordem).Select(Function(R) R.Arquivo_Remessa).FirstOrDefault(), "")
        End Using
    End Function

End Class
