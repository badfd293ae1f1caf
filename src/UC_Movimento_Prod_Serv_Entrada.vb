' The entry-side version of the product/service grid, reading all of its settings through
' Tela_Pai.Controlador_Movimento. Criar_Cabecalho_Prod_Serv builds the entry header from a
' configuration object filled from the movement settings. It stores the header in a WithEvents
' field, so the header's photo requests reach the handler at the end of this class. Line edits and
' deletes are refused for entries generated by a simplified exchange. A separate button opens the
' IPI devolution screen for the selected item.
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Funcoes

Public Class UC_Movimento_Prod_Serv_Entrada
    Inherits UC_Movimento_Prod_Serv

#Region "Campos / Objetos"
    ''' <summary>
    ''' This field is assigned only in Criar_Cabecalho_Prod_Serv, and until then the
    ''' Mostrar_Foto_Prod_Serv handler receives no events.
    ''' </summary>
    Private WithEvents _UC_Movimento_Prod_Serv_Cabecalho As UC_Movimento_Prod_Serv_Cabecalho_Entrada
#End Region

#Region "Construtor"
#End Region

#Region "Inicializa"
#End Region

#Region "Métodos Auxiliares"
    ''' <summary>
    ''' This narrows the base Tela_Pai to Tela_Movimento_Entrada, and reading it fails the
    ''' conversion if the base holds any other type.
    ''' </summary>
    Public Shadows ReadOnly Property Tela_Pai As Tela_Movimento_Entrada
        Get
            Return MyBase.Tela_Pai
        End Get
    End Property

#End Region

#Region "Eventos"
    ''' <summary>
    ''' Returns True unless the entry came from a simplified exchange. In that case it shows a
    ''' dialog and returns False. Acao picks the verb: Apagar gives "apagar" and any other action
    ''' gives "editar".
    ''' </summary>
    Protected Overrides Function Validar_Dados_Linha_Item(ByVal Retorno_Foco As Control, ByVal Linha As Movimento_Item, ByVal Acao As Acao_Validacao) _
    As Boolean
        If Tela_Pai.Controlador_Movimento.Entrada_Geraada_Atraves_Troca_Simplificada = True Then
            'Editar/Excluir linha do pedido
            Call Dialogo.Exibir(Tela_Raiz, Tela_em_Si,
                            "Atenção", String.Format("Não é possível {0} o item desta devolução. Favor usar a tela de troca simplificada.",
                                                     If(Acao = Acao_Validacao.Apagar, "apagar", "editar")),
                                                     Tamanhos_Dialogo_Modal:=1, Retorno_Foco:=Retorno_Foco)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Most flags are copied one-to-one from Configuracoes_Movimento. The exceptions are
    ''' HABILITA_TABELA_PRECO, which comes from the controller, the unit price edit, which is fixed
    ''' True, CASAS_DECIMAIS, which maps to CASAS_DECIMAIS_VALOR_UNITARIO, and
    ''' VISUALIZAR_PROD_SERV_RECOPI, which maps to VISUALIZAR_NUMERO_RECOPI.
    ''' </summary>
    Private Function Instanciar_Configuracoes_Prod_Serv_Cabecalho() As UC_Movimento_Prod_Serv_Cabecalho.Movimento_Prod_Serv_Cabecalho_Configuracoes
        Dim Configuracoes As New UC_Movimento_Prod_Serv_Cabecalho.Movimento_Prod_Serv_Cabecalho_Configuracoes
        Configuracoes.HABILITA_TABELA_PRECO = Tela_Pai.Controlador_Movimento.Habilita_Tabela_Preco
        Configuracoes.VISUALIZAR_PROD_SERV_TABELA_PRECO = Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_TABELA_PRECO
        Configuracoes.VISUALIZAR_PROD_SERV_PRECO_TOTAL = Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_PRECO_TOTAL
        Configuracoes.VISUALIZAR_PROD_SERV_DESCONTO_PERC = Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_DESCONTO_PERC
        Configuracoes.VISUALIZAR_PROD_SERV_DESCONTO_VALOR = Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_DESCONTO_VALOR
        Configuracoes.VISUALIZAR_PROD_SERV_ETIQUETA = Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_ETIQUETA
        Configuracoes.ALTERA_PROD_SERV_PRECO_UNITARIO = True 'Entrada libera o preco unitario
        Configuracoes.PRODUTO_SERIE_UM_POR_LINHA = Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.PRODUTO_SERIE_UM_POR_LINHA
        Configuracoes.PRODUTO_LOTE_UM_POR_LINHA = Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.PRODUTO_LOTE_UM_POR_LINHA
        Configuracoes.VISUALIZAR_PROD_SERV_PERC_ICMS = Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_PERC_ICMS
        Configuracoes.VISUALIZAR_PROD_SERV_PERC_IPI = Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_PERC_IPI
        Configuracoes.VISUALIZAR_PROD_SERV_PRECO_FINAL = Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_PRECO_FINAL
        Configuracoes.CASAS_DECIMAIS_VALOR_UNITARIO = Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.CASAS_DECIMAIS
        Configuracoes.VISUALIZAR_NUMERO_RECOPI = Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_RECOPI
        Configuracoes.VISUALIZAR_PROD_SERV_CAIXAS_COM = Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_CAIXAS_COM
        'Verifica se a operação movimenta vendedores ou processa servicos e ativa os campos na tabela
        If (Tela_Pai.Controlador_Movimento.Controlador_Operacoes.Linha.Movimenta_Comissao = True) Or
            (Tela_Pai.Controlador_Movimento.Controlador_Operacoes.Linha.S_Processa_Servico = True) Then
            ' These three columns are switched on only when the operation moves commission or
            ' processes services. Both tests are always evaluated, since Or does not
            ' short-circuit, and otherwise the flags keep the value the new object was created
            ' with.
            Configuracoes.VISUALIZAR_PROD_SERV_VENDEDOR1 = True
            Configuracoes.VISUALIZAR_PROD_SERV_VENDEDOR2 = True
            Configuracoes.VISUALIZAR_PROD_SERV_COMISSIONADO = True
        End If
        Return Configuracoes
    End Function

    Protected Overrides Function Criar_Cabecalho_Prod_Serv() As UC_Movimento_Prod_Serv_Cabecalho
        ' Instanciar_Configuracoes_Prod_Serv_Cabecalho is called here, so the settings are read at
        ' the moment the header is created.
        _UC_Movimento_Prod_Serv_Cabecalho =
            New UC_Movimento_Prod_Serv_Cabecalho_Entrada(Tela_Pai, Instanciar_Configuracoes_Prod_Serv_Cabecalho, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si)
        Return _UC_Movimento_Prod_Serv_Cabecalho
    End Function

    Private Sub Button_Devolucao_IPI_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button_Devolucao_IPI.Click

        Dim Item As Movimento_Item = Me.Retorna_Item_Selecionado
        ' Without a selected row the user gets a dialog and no IPI screen is opened.
        If Item Is Nothing Then
            Call Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                            "Editar", "Selecione um item para informar o IPI de Devolução.")
            Exit Sub
        End If

        Dim Tela As New UC_Movimento_Entrada_IPI_Devolvido(Item, Button_Devolucao_IPI)
        Call Exibir_Tela(Tela, Tela_Raiz, Tela_em_Si, True, 300, 0, True)

    End Sub

    Private Sub _UC_Movimento_Prod_Serv_Cabecalho_Mostrar_Foto_Prod_Serv(ByVal Ordem_Prod_Serv As Integer) Handles _UC_Movimento_Prod_Serv_Cabecalho.Mostrar_Foto_Prod_Serv
        ' Photo requests from the header are ignored when VISUALIZAR_PROD_SERV_FOTO is off.
        If Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_FOTO = True Then
            Call Mostra_Foto_Prod_Serv(0, Tela_Pai.Detalhe_Prod_Serv, Ordem_Prod_Serv)
        End If
    End Sub

#End Region

#Region "Enumeradores"
#End Region

#Region "Funções"
#End Region

End Class
