' Fiscal version of the market layout's opening screen. It rejects a sale operation that does not
' move money, clearing the chosen operation and asking the user to pick again. When the main
' connection is unreachable, it also falls back to the offline database.
Imports S9_Classes
Imports JaltaRio_Funcoes
Imports S9_Recursos
Imports S9_Ambiente

Public Class UC_Movimento_Layout_Mercado_Inicial_Fiscal
    Inherits UC_Movimento_Layout_Mercado_Inicial

    Public Sub New(ByVal Tela_Pai As Tela_Movimento_Layout_Saida_Mercado, Ordem_Operacao_Inicial As Integer, ByVal Ordem_Cliente_Inicial As Long, ByVal Ordem_Vendedor_Inicial As Integer, ByVal Ordem_Tabela_Inicial As Integer, ByVal Ordem_Vendedor2_Inicial As Integer, ByVal Ordem_Comissionado_Inicial As Integer, ByVal Cod_Modelo_Nota As String, ByVal Cod_Indicador_Presencial As String)
        MyBase.New(Tela_Pai, Ordem_Operacao_Inicial, Ordem_Cliente_Inicial, Ordem_Vendedor_Inicial, Ordem_Tabela_Inicial, Ordem_Vendedor2_Inicial, Ordem_Comissionado_Inicial, Cod_Modelo_Nota, Cod_Indicador_Presencial)
    End Sub

    ''' <summary>
    ''' And, not AndAlso, is used here, so both operation fields are read even when the type is not
    ''' a sale.
    ''' </summary>
    Protected Overrides Sub Valida_Operacao_Fiscal()
        If Controlador_Movimento.Controlador_Operacoes.Linha.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Venda) _
        And Not Controlador_Movimento.Controlador_Operacoes.Linha.Movimenta_Dinheiro Then
            Resetar_Operacao("Operação de Venda selecionada não efetiva financeiro.")

        End If

    End Sub

    ''' <summary>
    ''' Starts a new operation row, blanks the code, name and type fields, and zeroes
    ''' _Ordem_Operacao. The message is then shown on the operation search, which takes focus so a
    ''' valid operation must be chosen.
    ''' </summary>
    Private Sub Resetar_Operacao(ByVal Mensagem As String)
        Controlador_Movimento.Controlador_Operacoes.Nova_Linha()
        Codigo_Operacao = ""
        Nome_Operacao = ""
        Tipo_Operacao = ""
        _Ordem_Operacao = 0

        Busca_Operacao_Layout_Mercado.Mensagem_Erro = Mensagem
        Busca_Operacao_Layout_Mercado.Focus()
    End Sub


    ''' <summary>
    ''' Utilizando_Base_Offline is set before the controllers are moved to the offline connection,
    ''' so this fallback runs only once.
    ''' </summary>
    Protected Overrides Sub Verifica_Conexao_Base_Dados()
        ' Se a base de dados atual não tem conexao e tem uma base de dados alternativa, a utiliza
        If Not Ambiente.Sistema.Instancia.Utilizando_Base_Offline AndAlso Not Controlador_Movimento.Existe_Conexao(Ambiente.Banco_Dados.Conexao_Shop9) AndAlso Not String.IsNullOrEmpty(Ambiente.Banco_Dados.Conexao_Shop9_Offline) Then
            Ambiente.Sistema.Instancia.Utilizando_Base_Offline = True
            Controlador_Movimento.Trocar_Conexao_Controladores(Ambiente.Banco_Dados.Conexao_Shop9_Offline)
        End If
    End Sub
End Class
