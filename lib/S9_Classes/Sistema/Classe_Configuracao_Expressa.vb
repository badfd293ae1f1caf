Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The express setup wizard: 1 welcome, 2 the branch's tax regime and whether it issues fiscal
''' documents, 3 the first employee with his password, 4 done. Each step is written when the user
''' goes on from it.
''' </summary>
Public Class Classe_Configuracao_Expressa
    Inherits BindableBase

    ''' <summary>An entry of the tax regime list (Descricao shown, Valor the branch's CRT code).</summary>
    Public Class Item_Regime_Tributario
        Public Property Descricao As String
        Public Property Valor As Integer
    End Class

    ''' <summary>Raised when the step changes, so the screen shows the step's page.</summary>
    Public Event Atualizar_Aba()

    Public Sub New()
        Dim Filial = Ambiente.Filial_Atual.Instancia
        If Filial IsNot Nothing Then
            _Cod_Reg_Tributario = CInt(Val(If(Filial.CRT, 0)))
            _Habilitar_Emitir_Documentos_Fiscais = Filial.Utilizo_Modulos_Fiscais
        End If
    End Sub

    Private _Passo_Atual As Integer = 1
    Public Property Passo_Atual As Integer
        Get
            Return _Passo_Atual
        End Get
        Private Set(value As Integer)
            SetProperty(_Passo_Atual, value)
            Envia_Propriedade_Alterada("Podev_Voltar")
            Envia_Propriedade_Alterada("Podev_Prosseguir")
            Envia_Propriedade_Alterada("Podev_Final")
            RaiseEvent Atualizar_Aba()
        End Set
    End Property

    Public ReadOnly Property Podev_Voltar As Boolean
        Get
            Return Passo_Atual > 1 AndAlso Passo_Atual < 4
        End Get
    End Property

    Public ReadOnly Property Podev_Prosseguir As Boolean
        Get
            Return Passo_Atual < 3
        End Get
    End Property

    Public ReadOnly Property Podev_Final As Boolean
        Get
            Return Passo_Atual = 3
        End Get
    End Property

    Public ReadOnly Property Lista_Cod_Reg_Tributario As List(Of Item_Regime_Tributario)
        Get
            Return (From R As Tipos_Regime_Tributario In [Enum].GetValues(GetType(Tipos_Regime_Tributario))
                    Where R <> Tipos_Regime_Tributario.Nenhum
                    Select New Item_Regime_Tributario With {.Descricao = Ex_Enumeradores.Ler_Nome(R), .Valor = CInt(R)}).ToList()
        End Get
    End Property

    Private _Cod_Reg_Tributario As Integer
    Public Property Cod_Reg_Tributario As Integer
        Get
            Return _Cod_Reg_Tributario
        End Get
        Set(value As Integer)
            SetProperty(_Cod_Reg_Tributario, value)
            Cod_reg_tributario_Erro = ""
        End Set
    End Property

    Private _Cod_reg_tributario_Erro As String
    Public Property Cod_reg_tributario_Erro As String
        Get
            Return _Cod_reg_tributario_Erro
        End Get
        Set(value As String)
            SetProperty(_Cod_reg_tributario_Erro, value)
        End Set
    End Property

    Private _Habilitar_Emitir_Documentos_Fiscais As Boolean
    Public Property Habilitar_Emitir_Documentos_Fiscais As Boolean
        Get
            Return _Habilitar_Emitir_Documentos_Fiscais
        End Get
        Set(value As Boolean)
            SetProperty(_Habilitar_Emitir_Documentos_Fiscais, value)
        End Set
    End Property

    Private _Nome_Funcionario1 As String
    Public Property Nome_Funcionario1 As String
        Get
            Return _Nome_Funcionario1
        End Get
        Set(value As String)
            SetProperty(_Nome_Funcionario1, value)
            Nome_Funcionario1_Erro = ""
            Nome_Funcionario1_Alerta = If(Nome_Em_Uso(value), "Já existe um funcionário com este nome.", "")
        End Set
    End Property

    Private _Nome_Funcionario1_Erro As String
    Public Property Nome_Funcionario1_Erro As String
        Get
            Return _Nome_Funcionario1_Erro
        End Get
        Set(value As String)
            SetProperty(_Nome_Funcionario1_Erro, value)
        End Set
    End Property

    Private _Nome_Funcionario1_Alerta As String
    Public Property Nome_Funcionario1_Alerta As String
        Get
            Return _Nome_Funcionario1_Alerta
        End Get
        Set(value As String)
            SetProperty(_Nome_Funcionario1_Alerta, value)
        End Set
    End Property

    Public Property Senha_Funcionario1 As String
    Public Property Senha_Novamente_Funcionario1 As String

    Public Sub Voltar_Passo()
        If Passo_Atual > 1 Then Passo_Atual -= 1
    End Sub

    ''' <summary>
    ''' Writes the step shown and goes to the next one: step 2 the branch's regime and fiscal
    ''' documents, step 3 the first employee (unless one with a password exists already).
    ''' </summary>
    Public Sub Efetivar_Configuracao_Expressa()
        ' The passwords the screen copied serve this try alone: after a refusal, those typed next are copied and checked.
        Dim Senha = Senha_Funcionario1, Senha_Novamente = Senha_Novamente_Funcionario1
        Senha_Funcionario1 = Nothing
        Senha_Novamente_Funcionario1 = Nothing
        Select Case Passo_Atual
            Case 2
                Valida_Regime()
                Gravar_Filial()
            Case 3
                If Not Verifica_Funcionario_Fiscal_Existe() Then
                    Valida_Funcionario(Nome_Funcionario1, Senha, Senha_Novamente)
                    Gravar_Funcionario(Senha)
                End If
        End Select
        If Passo_Atual < 4 Then Passo_Atual += 1
    End Sub

    ''' <summary>A branch that issues fiscal documents must have its tax regime.</summary>
    Private Sub Valida_Regime()
        If Habilitar_Emitir_Documentos_Fiscais AndAlso Cod_Reg_Tributario = 0 Then
            Cod_reg_tributario_Erro = "O campo 'Regime Tributário' deve ser preenchido."
            Throw New Campo_Obrigatorio_Branco("Regime Tributário")
        End If
    End Sub

    ''' <summary>The first employee needs a name and a password typed the same twice.</summary>
    Public Shared Sub Valida_Funcionario(Nome As String, Senha As String, Senha_Novamente As String)
        If String.IsNullOrWhiteSpace(Nome) Then Throw New Campo_Obrigatorio_Branco("Nome do Funcionário 1")
        If String.IsNullOrEmpty(Senha) Then Throw New Campo_Obrigatorio_Branco("Nova Senha")
        If Senha <> Senha_Novamente Then Throw New Campo_Incorreto("Confirmar Senha", "A confirmação da senha não confere com a nova senha.")
    End Sub

    ''' <summary>Whether an employee with a password is registered (then no first employee is asked for).</summary>
    Public Function Verifica_Funcionario_Fiscal_Existe() As Boolean
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Return Contexto.Set(Of Funcionarios)().Any(Function(F) Not F.Inativo AndAlso F.Senha IsNot Nothing AndAlso F.Senha <> "")
        End Using
    End Function

    Private Function Nome_Em_Uso(Nome As String) As Boolean
        If String.IsNullOrWhiteSpace(Nome) Then Return False
        Dim Procurado = Nome.Trim()
        Try
            Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Return Contexto.Set(Of Funcionarios)().Any(Function(F) F.Nome = Procurado)
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub Gravar_Filial()
        Dim Filial = Ambiente.Filial_Atual.Instancia
        If Filial Is Nothing Then Exit Sub
        Dim Ordem = CInt(Filial.Ordem)
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Linha = Contexto.Set(Of Filiais)().FirstOrDefault(Function(F) F.Ordem = Ordem)
            If Linha Is Nothing Then Exit Sub
            Linha.CRT = Cod_Reg_Tributario
            Linha.Utilizo_Modulos_Fiscais = Habilitar_Emitir_Documentos_Fiscais
            Contexto.SaveChanges()
        End Using
        Filial.CRT = Cod_Reg_Tributario
        Filial.Utilizo_Modulos_Fiscais = Habilitar_Emitir_Documentos_Fiscais
    End Sub

    Private Sub Gravar_Funcionario(Senha As String)
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Codigos = Contexto.Set(Of Funcionarios)().Select(Function(F) F.Codigo).ToList()
            Dim Proximo = 1 + Codigos.Where(Function(C) IsNumeric(C)).Select(Function(C) CLng(C)).DefaultIfEmpty(0).Max()
            Dim Nome = Nome_Funcionario1.Trim()
            Contexto.Set(Of Funcionarios)().Add(New Funcionarios With {.Codigo = Proximo.ToString(),
                                                                       .Nome = Nome,
                                                                       .Apelido = Nome,
                                                                       .Senha = Extensoes_Criptografia_Shop8.Criptografa_Texto2(Senha)})
            Contexto.SaveChanges()
        End Using
    End Sub

End Class
