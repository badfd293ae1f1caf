' Declares what a movement screen exposes: log origin, movement controller, screen type, grids and
' email permissions. It also declares actions to clear, move focus, select by order, search
' movements, swap header data such as customer or salesperson, and print or send documents.
Imports System.Windows.Controls
Imports S9_Ambiente
Imports S9_Classes

Public Interface ITela_Movimento

    ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
    ReadOnly Property Controlador_Movimento As S9_Classes.Classe_Movimento
    ReadOnly Property Tipo_Tela As S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento
    ReadOnly Property Grid_Raiz As Grid
    ReadOnly Property Grid_Em_Si As Grid
    ReadOnly Property Permite_Alterar_Caixa_Padrao As Boolean
    Property Buscando_Movimento As Boolean
    Property Tela_Atalho As Tela_Movimento_Atalho
    ReadOnly Property Permissoes_Email As S9_Classes.Permissoes_Email

    Sub Limpar()
    Sub Mover_Foco_Proximo()
    Sub Selecionar(Ordem As Integer)
    Sub Chama_Tela_Configuracoes(Container_Raiz As Grid, Container_Desabilitar As Grid)
    Function Permite_Busca() As Boolean
    ''' <summary>
    ''' Containers and controller are passed in explicitly rather than read from Grid_Raiz,
    ''' Grid_Em_Si and Controlador_Movimento; Permite_Salvar_Filtros defaults to True.
    ''' </summary>
    Sub Buscar_Movimento(Container_Raiz As Grid, Container_Desabilitar As Grid, Retorno_Foco As Control, Controlador As S9_Classes.Classe_Movimento, Exibir_Grid_Prod_Serv As Boolean, Optional Permite_Salvar_Filtros As Boolean = True)
    Sub Trocar_Cliente()
    Sub Trocar_Operacao()
    Sub Trocar_Modelo_Nota()
    Sub Trocar_Tabela()
    Sub Trocar_Vendedor1()
    Sub Trocar_Vendedor2()
    Sub Trocar_Comissionado()
    Sub Trocar_Presencial()
    Sub Trocar_Observacoes()
    Sub Boleto_Laser()
    Sub Carne_Codigo_Barras()
    Sub Carne()
    Sub Ticket()
    Sub Fatura()
    Sub Folha_Despacho()
    Sub Enviar_Email()
    Sub Enviar_Ticket_PDF_Email()
    Sub Enviar_NFe()
    Sub Enviar_NFCe()
    Sub Enviar_SAT()

End Interface
