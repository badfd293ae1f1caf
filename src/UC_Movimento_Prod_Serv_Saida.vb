' Specializes the movement item grid for exit movements. It builds the item header from the exit
' screen's movement settings, gates editing and deletion of item lines, and shows product photos
' when the settings allow it. Criar_Cabecalho_Prod_Serv must run before item editing, because
' Continua_Editar_Item and the photo handler use the header it stores. Validation first blocks
' changes to items of a fiscal-coupon movement linked to a transfer, then asks for confirmation
' before editing a line whose stock a service order already posted. Deletion checks a release
' permission for non-superusers, then flags the line as deleted outside fiscal execution.
Imports System.Windows
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes

Public Class UC_Movimento_Prod_Serv_Saida
    Inherits UC_Movimento_Prod_Serv

    ''' <summary>
    ''' Holds the header made in Criar_Cabecalho_Prod_Serv; because it is WithEvents, assigning it
    ''' connects the Mostrar_Foto_Prod_Serv handler below.
    ''' </summary>
    Private WithEvents _UC_Movimento_Prod_Serv_Cabecalho As UC_Movimento_Prod_Serv_Cabecalho_Saida

    ''' <summary>
    ''' Hides the base property with the exit screen type, so Detalhe_Prod_Serv and the movement
    ''' controller are reached without casts; the base value is narrowed on each read.
    ''' </summary>
    Public Shadows ReadOnly Property Tela_Pai As Tela_Movimento_Saida
        Get
            Return MyBase.Tela_Pai
        End Get
    End Property


    Protected Overrides Function Validar_Dados_Linha_Item(Retorno_Foco As System.Windows.Controls.Control, Item As S9_Classes.Movimento_Item, Acao As Acao_Validacao) As Boolean

        ' The transfer check applies only to fiscal-coupon movements; other operation types go
        ' straight to the edit confirmation.
        If Tela_Pai.Controlador_Movimento.Linha.Tipo_Operacao = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.CUPOM_FISCAL) Then
            Using cont As S9DbContext = S9_Classe_Dados.Util.ContextoFactory.Conectar()
                ' Any transfer row whose Ordem_Movimento equals this movement's Ordem ties the
                ' movement to a transfer, so both editing and deleting its items are refused here.
                Dim Itens_Mov_Vinculo = (From F In cont.Set(Of Movimento_Transferencias)() Where F.Ordem_Movimento = Tela_Pai.Controlador_Movimento.Linha.Ordem).Any

                If Itens_Mov_Vinculo = True Then
                    ' The verb in the message follows Acao: Apagar gives "apagar", and any other
                    ' action gives "editar".
                    Dialogo.Exibir(Tela_Raiz, Tela_em_Si, Titulo:="Atenção",
                                   Mensagem:=String.Format("Não é possível {0} o item desta transferência. Favor usar a tela de transferência.", If(Acao = UC_Movimento_Prod_Serv.Acao_Validacao.Apagar, "apagar", "editar")),
                                   CallBack:=Nothing,
                                   Retorno_Foco:=Retorno_Foco, Alinhamento_Msg:=TextAlignment.Center,
                                   Alerta:=False)
                    Return False
                End If
            End Using
        End If


        If Acao = Acao_Validacao.Editar Then
            ' Only editing asks for confirmation; deleting a line whose stock was posted in a
            ' service order passes this check.
            If Item.Linha_Banco_Dados.Estoque_Efetivado_OS = True Then
                ' Answering "Não" cancels the edit; any other answer lets validation succeed.
                If Dialogo_Modal.Mostrar(Titulo:="Atenção", Texto:="Essa linha já teve estoque baixado na Ordem de Serviço. Tem certeza que deseja alterá-la?", controle:=Button_Editar_Item, Botoes_CollView:={"Sim", "Não"}, Estilos_Botao:={"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, Somente_Exibir:=False, Botao_Exibir:="OK", Tamanho:=Tamanhos_Dialogo_Modal.Medio) = "Não" Then Return False
            End If
        End If

        Return True

    End Function

    Protected Overrides Sub Continua_Editar_Item(Item_Selecionado As S9_Classes.Movimento_Item)
        MyBase.Continua_Editar_Item(Item_Selecionado)
        ' Runs after the base edit setup, so the header fields are enabled or disabled for the
        ' edited line's product/service type.
        Me._UC_Movimento_Prod_Serv_Cabecalho.Habilita_Desabilita_Campos_Tela(Item_Selecionado.Linha_Banco_Dados.Tipo)
        ' Technician fields follow the movement settings only for service-order lines; a line of
        ' any other type hides both technicians even when the settings show them.
        If Ex_Enumeradores.Ler_Item(Of Enumerador.Tipos_Prod_Serv, String)(Item_Selecionado.Linha_Banco_Dados.Tipo, False) = Enumerador.Tipos_Prod_Serv.PROD_SERV_OS Then
            Me.UC_Movimento_Prod_Serv_Cabecalho.Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_PROD_SERV_TECNICO1 = Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_TECNICO1
            Me.UC_Movimento_Prod_Serv_Cabecalho.Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_PROD_SERV_TECNICO2 = Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_TECNICO2
        Else
            'Se a linha sendo editada nao for OS, para nao exibir o tecnico do header.
            Me.UC_Movimento_Prod_Serv_Cabecalho.Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_PROD_SERV_TECNICO1 = False
            Me.UC_Movimento_Prod_Serv_Cabecalho.Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_PROD_SERV_TECNICO2 = False
        End If
    End Sub

    Public Overrides Sub Permite_Editar_Prod_Serv(Linha As S9_Classes.Movimento_Item)
        ' Editing goes on when no password is required, or when the release permission returns
        ' True for the configured flag; otherwise the call does nothing. Unlike deletion,
        ' superusers are not exempted here.
        If Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.EXIGE_SENHA_PARA_EDITAR_ITENS = False OrElse Me.Tela_Pai.Controlador_Movimento.Permissoes_Movimento.PODE_LIBERAR_EXCLUIR_PRODUTOS(Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.EXIGE_SENHA_PARA_EDITAR_ITENS) = True Then
            Me.Continua_Editar_Item(Linha)
        End If
    End Sub


    Protected Overrides Sub Continua_Apagando_Produto(Item_Selecionado As S9_Classes.Movimento_Item)
        ' Superusers skip the permission check, and so does every user when deletion needs no
        ' password.
        If Ambiente.Usuario_Atual.Instancia.Superusuario = False AndAlso Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.EXIGE_SENHA_PARA_EXCLUIR_ITENS = True Then
            If Me.Tela_Pai.Controlador_Movimento.Permissoes_Movimento.PODE_LIBERAR_EXCLUIR_PRODUTOS(Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.EXIGE_SENHA_PARA_EXCLUIR_ITENS) = False Then
                Exit Sub
            End If
        End If

        MyBase.Continua_Apagando_Produto(Item_Selecionado)

        ' The line is marked as deleted by the shop only after the base deletion has run, and only
        ' outside fiscal execution.
        If Ambiente.Fiscal.Geral.Executando_Fiscal = False Then Item_Selecionado.Linha_Banco_Dados.Excluido_Pelo_Shop = True
    End Sub

    Private Sub _UC_Movimento_Prod_Serv_Cabecalho_Mostrar_Foto_Prod_Serv(Ordem_Prod_Serv As Integer) Handles _UC_Movimento_Prod_Serv_Cabecalho.Mostrar_Foto_Prod_Serv
        ' The header raises this event with the chosen product/service Ordem; nothing is shown
        ' unless the photo setting is on.
        If Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_FOTO = True Then
            MyBase.Mostra_Foto_Prod_Serv(0, Tela_Pai.Detalhe_Prod_Serv, Ordem_Prod_Serv)
        End If
    End Sub

    ''' <summary>
    ''' Copies the exit movement settings into the header configuration. Most flags pass straight
    ''' through, but the unit price is always editable. The serial and lot one-per-line flags are
    ''' turned off when stock is posted at EFETIVAR with serials or lots entered on the expedition
    ''' screen. Example: PRODUTO_SERIE_UM_POR_LINHA True, Momento_Efetiva_Estoque EFETIVAR and
    ''' Series_Tela_Expedicao True give False; with Series_Tela_Expedicao False the result is True.
    ''' </summary>
    Protected Function Instanciar_Configuracoes_Prod_Serv_Cabecalho() As UC_Movimento_Prod_Serv_Cabecalho.Movimento_Prod_Serv_Cabecalho_Configuracoes
        ' Price table selection is enabled only when changing the default table is allowed and the
        ' customer has no table of its own (Ordem_Tabelas_Preco = 0). Each DirectCast needs the
        ' controller to be a Classe_Movimento.
        Dim retorno As New UC_Movimento_Prod_Serv_Cabecalho.Movimento_Prod_Serv_Cabecalho_Configuracoes With {
            .HABILITA_TABELA_PRECO = If(Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.ALTERAR_TABELA_PADRAO = True AndAlso DirectCast(Me.Tela_Pai.Controlador_Movimento, Classe_Movimento).Controlador_Cli_For.Linha.Ordem_Tabelas_Preco = 0, True, False),
            .VISUALIZAR_PROD_SERV_TABELA_PRECO = Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_TABELA_PRECO,
            .VISUALIZAR_PROD_SERV_VENDEDOR1 = Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_VENDEDOR1,
            .VISUALIZAR_PROD_SERV_VENDEDOR2 = Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_VENDEDOR2,
            .VISUALIZAR_PROD_SERV_COMISSIONADO = Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_COMISSIONADO,
            .VISUALIZAR_PROD_SERV_PRECO_TOTAL = Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_PRECO_TOTAL,
            .VISUALIZAR_PROD_SERV_DESCONTO_PERC = Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_DESCONTO_PERC,
            .VISUALIZAR_PROD_SERV_DESCONTO_VALOR = Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_DESCONTO_VALOR,
            .VISUALIZAR_PROD_SERV_ACRESCIMO_PERC = Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_ACRESCIMO_PERC,
            .VISUALIZAR_PROD_SERV_ACRESCIMO_VALOR = Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_ACRESCIMO_VALOR,
            .VISUALIZAR_PROD_SERV_ETIQUETA = Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_ETIQUETA,
            .ALTERA_PROD_SERV_PRECO_UNITARIO = True,
            .PRODUTO_SERIE_UM_POR_LINHA = If(Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.PRODUTO_SERIE_UM_POR_LINHA = True AndAlso Not (DirectCast(Me.Tela_Pai.Controlador_Movimento, Classe_Movimento).Controlador_Operacoes.Linha.Momento_Efetiva_Estoque = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Momento_Efetiva_Estoque.EFETIVAR) AndAlso DirectCast(Me.Tela_Pai.Controlador_Movimento, Classe_Movimento).Controlador_Operacoes.Linha.Series_Tela_Expedicao = True), True, False),
            .PRODUTO_LOTE_UM_POR_LINHA = If(Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.PRODUTO_LOTE_UM_POR_LINHA = True AndAlso Not (DirectCast(Me.Tela_Pai.Controlador_Movimento, Classe_Movimento).Controlador_Operacoes.Linha.Momento_Efetiva_Estoque = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Momento_Efetiva_Estoque.EFETIVAR) AndAlso DirectCast(Me.Tela_Pai.Controlador_Movimento, Classe_Movimento).Controlador_Operacoes.Linha.Lotes_Tela_Expedicao = True), True, False),
            .VISUALIZAR_PROD_SERV_PERC_ICMS = Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_PERC_ICMS,
            .VISUALIZAR_PROD_SERV_PERC_IPI = Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_PERC_IPI,
            .VISUALIZAR_PROD_SERV_PRECO_FINAL = Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_PRECO_FINAL,
            .VISUALIZAR_NUMERO_RECOPI = Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_RECOPI
        }
        Return retorno
    End Function

    Protected Overrides Function Criar_Cabecalho_Prod_Serv() As UC_Movimento_Prod_Serv_Cabecalho
        ' The new header is stored in the WithEvents field before it is returned, so the caller
        ' and this class share the same instance.
        Me._UC_Movimento_Prod_Serv_Cabecalho = New UC_Movimento_Prod_Serv_Cabecalho_Saida(Tela_Pai, Me.Instanciar_Configuracoes_Prod_Serv_Cabecalho(), Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, False)
        Return Me._UC_Movimento_Prod_Serv_Cabecalho
    End Function

End Class
