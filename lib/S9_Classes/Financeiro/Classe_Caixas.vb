Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The cash registers (table Caixas) of the branch: code and name, the supervisor told of withdrawals and the
''' alert value, the registers cash goes to on closing and on withdrawals, and the employees allowed to sell, undo
''' sales, move cash and transfer on it.
''' </summary>
Public Class Classe_Caixas
    Inherits Classe_Financeiro_Cadastro_Base(Of Caixas)

    Public ReadOnly Property Detalhe_Funcionario_Supervisor As New Detalhes_Sub_Tabela(Of Funcionarios, Caixas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Caixa_Fechamento As New Detalhes_Sub_Tabela(Of Caixas, Caixas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Caixa_Sangria As New Detalhes_Sub_Tabela(Of Caixas, Caixas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Controlador_Funcionarios_Caixas_Fazer_Venda As Classe_Caixas_Funcionarios(Of View_Caixas_Funcionarios_Fazer_Venda)
    Public ReadOnly Property Controlador_Funcionarios_Caixas_Desfazer_Venda As Classe_Caixas_Funcionarios(Of View_Caixas_Funcionarios_Desfazer_Venda)
    Public ReadOnly Property Controlador_Funcionarios_Caixas_Movimento As Classe_Caixas_Funcionarios(Of View_Caixas_Funcionarios_Movimento)
    Public ReadOnly Property Controlador_Funcionarios_Caixas_Transferencia As Classe_Caixas_Funcionarios(Of View_Caixas_Funcionarios_Transferencia)

    Public Sub New()
        Controlador_Funcionarios_Caixas_Fazer_Venda = New Classe_Caixas_Funcionarios(Of View_Caixas_Funcionarios_Fazer_Venda)(Function() Contexto_Linha)
        Controlador_Funcionarios_Caixas_Desfazer_Venda = New Classe_Caixas_Funcionarios(Of View_Caixas_Funcionarios_Desfazer_Venda)(Function() Contexto_Linha)
        Controlador_Funcionarios_Caixas_Movimento = New Classe_Caixas_Funcionarios(Of View_Caixas_Funcionarios_Movimento)(Function() Contexto_Linha)
        Controlador_Funcionarios_Caixas_Transferencia = New Classe_Caixas_Funcionarios(Of View_Caixas_Funcionarios_Transferencia)(Function() Contexto_Linha)
    End Sub

    ''' <summary>The registers of the current branch.</summary>
    Protected Overrides Function Linhas(Contexto As S9DbContext) As IQueryable(Of Caixas)
        If Ambiente.Filial_Atual.Instancia Is Nothing Then Return Contexto.Set(Of Caixas)()
        Dim Filial As Integer = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
        Return Contexto.Set(Of Caixas)().Where(Function(C) C.Ordem_Filial = Filial)
    End Function

    ''' <summary>The name of another register with the code Codigo, or "" when no other one has it.</summary>
    Public Shadows Function Busca_Codigo_Repetido(Codigo As Object) As String
        Return Nome_Codigo_Repetido(Codigo)
    End Function

    Public ReadOnly Property Existe_Funcionarios_Fazer_Venda As Boolean
        Get
            Return Controlador_Funcionarios_Caixas_Fazer_Venda.Lista.Count > 0
        End Get
    End Property

    Public ReadOnly Property Existe_Funcionarios_Desfazer_Venda As Boolean
        Get
            Return Controlador_Funcionarios_Caixas_Desfazer_Venda.Lista.Count > 0
        End Get
    End Property

    Public ReadOnly Property Existe_Funcionarios_Movimento As Boolean
        Get
            Return Controlador_Funcionarios_Caixas_Movimento.Lista.Count > 0
        End Get
    End Property

    Public ReadOnly Property Existe_Funcionarios_Transferencia As Boolean
        Get
            Return Controlador_Funcionarios_Caixas_Transferencia.Lista.Count > 0
        End Get
    End Property

    Public Overrides Property Linha As Caixas
        Get
            Return MyBase.Linha
        End Get
        Set(value As Caixas)
            MyBase.Linha = value
            Dim Ordem = If(value Is Nothing, 0, value.Ordem)
            Controlador_Funcionarios_Caixas_Fazer_Venda.Carregar(Ordem)
            Controlador_Funcionarios_Caixas_Desfazer_Venda.Carregar(Ordem)
            Controlador_Funcionarios_Caixas_Movimento.Carregar(Ordem)
            Controlador_Funcionarios_Caixas_Transferencia.Carregar(Ordem)
            If value IsNot Nothing Then
                Detalhe_Funcionario_Supervisor.Valor_Salvar = value.Ordem_Funcionario_Supervisor
                Detalhe_Caixa_Fechamento.Valor_Salvar = value.Ordem_Caixa_Fechamento
                Detalhe_Caixa_Sangria.Valor_Salvar = value.Ordem_Caixa_Sangria
            End If
            For Each Nome In {"Existe_Funcionarios_Fazer_Venda", "Existe_Funcionarios_Desfazer_Venda", "Existe_Funcionarios_Movimento", "Existe_Funcionarios_Transferencia"}
                Envia_Propriedade_Alterada(Nome)
            Next
        End Set
    End Property

    ''' <summary>A new register of the current branch.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        If Ambiente.Filial_Atual.Instancia IsNot Nothing Then Linha.Ordem_Filial = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
    End Sub

    ''' <summary>With neither the operator nor the supervisor told of withdrawals, there is no supervisor nor alert value.</summary>
    Public Sub Desmarcou_Opcoes_Envio()
        If Linha Is Nothing OrElse Linha.Sangria_Envia_Operador OrElse Linha.Sangria_Envia_Supervisor Then Exit Sub
        Linha.Sangria_Valor_Alerta = 0
        Detalhe_Funcionario_Supervisor.Inicializar()
    End Sub

    Private Shared Function Ordem(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    ''' <summary>
    ''' The code and the name are required, and when withdrawals are told (to the operator or the supervisor) the alert
    ''' value, and the supervisor when he is told.
    ''' </summary>
    Protected Overrides Sub Validar_Obrigatorios()
        MyBase.Validar_Obrigatorios()
        If Linha.Sangria_Envia_Supervisor AndAlso Linha.Ordem_Funcionario_Supervisor = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Supervisor")
        If (Linha.Sangria_Envia_Operador OrElse Linha.Sangria_Envia_Supervisor) AndAlso Linha.Sangria_Valor_Alerta = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Valor de Alerta")
    End Sub

    ''' <summary>Writes the register with its supervisor, its closing and withdrawal registers and its employees.</summary>
    Public Overrides Sub Gravar_Linha()
        If Linha Is Nothing Then
            MyBase.Gravar_Linha()
            Exit Sub
        End If
        Linha.Ordem_Funcionario_Supervisor = Ordem(Detalhe_Funcionario_Supervisor)
        Linha.Ordem_Caixa_Fechamento = Ordem(Detalhe_Caixa_Fechamento)
        Linha.Ordem_Caixa_Sangria = Ordem(Detalhe_Caixa_Sangria)
        ' A new register gets its Ordem when first written; its employees are tied to it afterwards.
        If Linha.Ordem = 0 Then MyBase.Gravar_Linha()
        Controlador_Funcionarios_Caixas_Fazer_Venda.Definir_Caixa(Linha.Ordem)
        Controlador_Funcionarios_Caixas_Desfazer_Venda.Definir_Caixa(Linha.Ordem)
        Controlador_Funcionarios_Caixas_Movimento.Definir_Caixa(Linha.Ordem)
        Controlador_Funcionarios_Caixas_Transferencia.Definir_Caixa(Linha.Ordem)
        MyBase.Gravar_Linha()
    End Sub

End Class
