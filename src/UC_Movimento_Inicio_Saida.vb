' Outgoing-movement version of the generic UC_Movimento_Inicio start panel: it binds the base to
' the saída item, controller and operation types and passes its constructor arguments through
' unchanged. The overrides add rules for this kind of movement. A required default customer
' operation is checked, and a movement is opened by sequence only after permission checks. The
' customer search filter is keyed by screen type, and an overridable connection check runs before
' the base starts a new movement.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports JaltaRio_Funcoes

Public Class UC_Movimento_Inicio_Saida

    Inherits UC_Movimento_Inicio(Of Movimento_Item_Saida, Classe_Movimento_Item_Saida_Tela_Saida, _
                                                     Classe_Movimento_Saida_Tela_Saida, Classe_Operacoes_Movimento_Saida)


    Public Sub New(ByVal Tela_Pai As Tela_Movimento_Saida,
                   ByVal Ordem_Operacao_Inicial As Integer,
                   ByVal Ordem_Cliente_Inicial As Int64,
                   ByVal Ordem_Vendedor_Inicial As Integer,
                   ByVal Ordem_Tabela_Inicial As Integer,
                   ByVal Ordem_Vendedor2_Inicial As Integer,
                   ByVal Ordem_Comissionado_Inicial As Integer,
                   ByVal Cod_Modelo_Nota As String,
                   ByVal Cod_Indicador_Presencial As String)

        MyBase.New(Tela_Pai, _
                   Ordem_Operacao_Inicial, _
                   Ordem_Cliente_Inicial, _
                   Ordem_Vendedor_Inicial, _
                   Ordem_Tabela_Inicial, _
                   Ordem_Vendedor2_Inicial, _
                   Ordem_Comissionado_Inicial, _
                   Cod_Modelo_Nota, _
                   Cod_Indicador_Presencial)
    End Sub

    ''' <summary>
    ''' Runs only when the configuration demands it. If the check throws, its message shows on
    ''' Operacao, focus moves there and _Ordem_Operacao takes the customer's default saída
    ''' operation.
    ''' </summary>
    Public Overrides Sub Valida_Configuracoes()
        If Controlador_Movimento.Configuracoes_Movimento.EXIGE_OPERACAO_PADRAO_CLIENTE Then
            Try
                Controlador_Movimento.Verifica_Operacao_Padrao_Cli_For()
            Catch Ex As System.Exception
                Me.Operacao.Mensagem_Erro = Ex.Message
                Me.Operacao.Focus()
                _Ordem_Operacao = _Tela_Pai.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Operacao_Padrao_Saida
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Non-superusers holding the own-sales permission are checked further. Example: items sold by
    ''' vendors 5 and 7, current user 5, so Existe_Outro is True and the search is refused. Users
    ''' without that permission skip this query.
    ''' </summary>
    Protected Overrides Sub Validar_Permissao_Busca_Sequencia(ByVal Contexto As S9_Classe_Dados.S9DbContext, ByVal Ordem_Movimento As Integer)

        If Not Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_ENCONTRAR_F11 Then Throw New Exception("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para buscar saídas.")

        If Not Ambiente.Usuario_Atual.Instancia.Superusuario Then
            If Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_ENCONTRAR_PROPRIAS_F11 Then
                ' Joins the movement to its item lines, ignoring internal operation types, deleted
                ' and invalid records; Any stops at the first match.
                Dim Existe_Outro As Boolean = (From Reg In Contexto.Set(Of Movimento)() Join Item In Contexto.Set(Of Movimento_Prod_Serv)() _
                                    On Reg.Ordem Equals Item.Ordem_Movimento
                    Where Reg.Ordem = Ordem_Movimento _
                    And Not Ambiente.Movimento.Operacoes_Internas_Tipos.Contains(Reg.Tipo_Operacao) _
                    And Not Reg.Apagado _
                    And Not Reg.Invalido _
                    And Item.Ordem_Vendedor <> CType(Ambiente.Usuario_Atual.Instancia, S9_Classe_Dados.Funcionarios).Ordem).Any

                If Existe_Outro Then Throw New Exception("O funcionário atual não tem permissão para localizar vendas de outros vendedores.")
            End If
        End If
    End Sub

    Protected Overrides Sub B_Nova_Click()
        ' The connection hook runs before the base creates the new movement.
        Verifica_Conexao_Base_Dados()
        MyBase.B_Nova_Click()
    End Sub

    Protected Overrides Sub Configura_Filtro_Cli_For()
        ' Filter set name is the screen type's code plus "_Cli_For", so each screen type gets its
        ' own filter controller key.
        _Tela_Busca_Cliente.Controlador.Criar_Controlador_Filtros(True, Ex_Enumeradores.Ler_Codigo(Tela_Pai.Tipo_Tela).ToString() & "_Cli_For")
        ' Limits customer search to the current branch when the movement configuration says so.
        _Tela_Busca_Cliente.Controlador.Controlador_Filtro.Somente_Filial_Atual = Controlador_Movimento.Configuracoes_Movimento.BUSCAR_CLIENTE_FILIAL_ATUAL
    End Sub

    Protected Overrides Sub Configura_Filtro_Vendedor()
    End Sub

    Protected Overrides Sub Configura_Filtro_Comissionado()
    End Sub

    Protected Overrides Sub Configura_Filtro_Vendedor_2()
    End Sub

    ''' <summary>
    ''' Switches the panel to the offline base when the main one fails: the fiscal panel does it
    ''' (it overrides this); this one keeps the main connection.
    ''' </summary>
    Protected Overridable Sub Verifica_Conexao_Base_Dados()
    End Sub

End Class
