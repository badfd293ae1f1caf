Imports System.Runtime.CompilerServices
Imports S9_Ambiente

''' <summary>
''' The permissions of the current employee on a movement screen (Permissoes of the screen): each
''' function is named as the permission it checks and says whether the employee has it. When he
''' has not and the caller gives a message, Validar_Permissao lets the screen ask a supervisor to
''' release it; a permission released stays released for this movement screen. The functions that
''' the screen's settings protect with a password (Exige_Senha) ask, through Validar_Funcao, for an
''' employee who has the permission.
''' </summary>
Public Class Classe_Movimento_Saidas_Permissoes_Func
    Inherits Permissoes

    ' The seller's permissions, when they replace the current employee's (Substitui_Permissao_Atraves_Vendedor).
    Private _Permissoes_Vendedor As Permissoes
    Private ReadOnly _Liberadas As New HashSet(Of String)

    Public Event Validar_Permissao(e As Permissoes_Movimento_Validar_EventArgs)
    Public Event Validar_Funcao(e As Funcao_Movimento_Validar_EventArgs)
    Public Event Permissoes_Recarregadas()

    Public Sub New()
        Me.New("Saidas")
    End Sub

    Public Sub New(Tela As String)
        MyBase.New(Tela, Usuario_Atual_Ordem())
    End Sub

    Private Shared Function Usuario_Atual_Ordem() As Integer
        If Ambiente.Usuario_Atual.Instancia Is Nothing Then Return 0
        Return CInt(Ambiente.Usuario_Atual.Instancia.Ordem)
    End Function

    ''' <summary>
    ''' The movement's seller becomes the employee whose permissions count (a sale entered by a
    ''' cashier for a seller); Permissoes_Recarregadas tells the screen.
    ''' </summary>
    Public Sub Substitui_Permissao_Atraves_Vendedor(Ordem_Vendedor As Integer)
        If Ordem_Vendedor = 0 OrElse Ordem_Vendedor = Ordem_Funcionario Then Exit Sub
        _Permissoes_Vendedor = New Permissoes(Tela, Ordem_Vendedor)
        _Liberadas.Clear()
        RaiseEvent Permissoes_Recarregadas()
    End Sub

    ''' <summary>Whether the employee (or the seller who replaced him) has the yes/no permission.</summary>
    Public Overrides Function Valor_Boolean(ID As String) As Boolean
        If _Permissoes_Vendedor IsNot Nothing Then Return _Permissoes_Vendedor.Valor_Boolean(ID)
        Return MyBase.Valor_Boolean(ID)
    End Function

    ''' <summary>
    ''' Whether the employee has the permission (the caller's name); without it, and when
    ''' Pedir_Liberacao, the screen is asked for a supervisor's release.
    ''' </summary>
    Protected Function Permitido(Pedir_Liberacao As Boolean, Mensagem As String, <CallerMemberName> Optional ID As String = Nothing) As Boolean
        If _Liberadas.Contains(ID) OrElse Valor_Boolean(ID) Then Return True
        If Not Pedir_Liberacao Then Return False
        Dim Args As New Permissoes_Movimento_Validar_EventArgs With {.Mensagem = Mensagem, .Permissao_Especifica = ID}
        RaiseEvent Validar_Permissao(Args)
        If Not Args.Liberado Then Return False
        _Liberadas.Add(ID)
        Return True
    End Function

    ''' <summary>The permission ID stays released for this movement screen (another employee with it gave his password).</summary>
    Public Sub Liberar_Permissao(ID As String)
        If Not String.IsNullOrEmpty(ID) Then _Liberadas.Add(ID)
    End Sub

    ''' <summary>
    ''' A function the settings protect with a password: free when they do not; otherwise an
    ''' employee who has the permission (the caller's name) must give his password.
    ''' </summary>
    Protected Function Liberar_Com_Senha(Exige_Senha As Boolean, <CallerMemberName> Optional ID As String = Nothing) As Boolean
        If Not Exige_Senha Then Return True
        Dim Args As New Funcao_Movimento_Validar_EventArgs With {
            .Mensagem = "Esta função exige a senha de um funcionário com permissão.",
            .Funcao_Especifica = Function(Ordem) New Permissoes(Tela, Ordem, ID).Valor_Boolean(ID)}
        RaiseEvent Validar_Funcao(Args)
        Return Args.Liberado
    End Function

    Public Function PODE_ACESSAR_NFE_COMPLEMENTAR(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function PODE_APAGAR_MOVIMENTO(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function PODE_FECHAR_CAIXA_ATALHO(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function PODE_IMPORTAR_ENTRADA_NA_DEV_FORNECEDOR(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function PODE_IMPORTAR_PROD_SERV_OUTRA_OPERACAO(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function PODE_IMPRIMIR_TICKET(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_MOSTRAR_ESTOQUE_LANCAR_PRODUTO(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_PODE_ACESSAR_DADOS_BASICOS_CLIENTE(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_PODE_APAGAR_DOCS(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_PODE_CADASTRAR_NOVOS_CLIENTES(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_PODE_CANCELAR_CUPOM_FISCAL(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_PODE_CANCELAR_ITEM(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_PODE_CANCELAR_NFE(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_PODE_EDITAR_DADOS_BASICOS_CLIENTE(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_PODE_ENCONTRAR_F11(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_PODE_ENCONTRAR_PROPRIAS_F11(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_PODE_ENVIAR_NFCE(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_PODE_ENVIAR_NFE_REFERENCIADA(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_PODE_ENVIAR_SAT(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_PODE_GRAVAR_DOCS(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_PODE_IMPORTAR_OS(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_PODE_IMPORTAR_PROD_SERV_TRANSFERENCIA(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_PODE_LIBERAR_ALTERAR_PRECO_UNIT(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_PODE_NFE_CARTA_CORRECAO(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_PODE_RESERVA_MERCADORIA(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_PODE_TRANSFORMAR_ORCAMENTO_VENDA(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_PODE_TROCA_SIMPLIFICADA(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_PODE_VENDAS_PODE_ENVIAR_NFE(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_PODE_VER_INFORMACOES_CLIENTES_EXCLUSIVOS(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_PODE_VER_PONTOS_FIDELIDADE(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_VER_CUSTO_EM_TOTAIS(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function VENDAS_PODE_GRAVAR_FORMA_PAGTO(Pedir_Liberacao As Boolean, Mensagem As String) As Boolean
        Return Permitido(Pedir_Liberacao, Mensagem)
    End Function

    Public Function VENDAS_PODE_RECEBER_VENDAS(Pedir_Liberacao As Boolean, Mensagem As String) As Boolean
        Return Permitido(Pedir_Liberacao, Mensagem)
    End Function

    Public Function PODE_LIBERAR_EXCLUIR_PRODUTOS(Optional Exige_Senha As Boolean = True) As Boolean
        Return Liberar_Com_Senha(Exige_Senha)
    End Function

    Public Function VENDAS_PODE_LIBERAR_LIMPAR_TELA(Optional Exige_Senha As Boolean = True) As Boolean
        Return Liberar_Com_Senha(Exige_Senha)
    End Function
End Class
