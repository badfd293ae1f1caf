' Handles the options menu of the product and service registration screen. One click handler finds
' out which menu item was chosen, checks that a record is loaded and that the user may act, then
' opens the matching child screen or shows a warning dialog. When the code field still has focus
' with text in it, the click is deferred: a handler that replays it is attached to Editar_Terminou
' and focus is moved on. That handler is detached once a click runs through to the end. Child
' screens are shown through Modulo_Animacoes.Exibir_Tela inside Tela_Raiz and Tela_Em_Si, or
' inside those of Tela_Pai when one is set.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Imports S9_Classes
Imports S9_Classes.Classes
Imports S9_Classes.Contratos

Imports S9_Classe_Dados
Imports S9_Classe_Dados.Classes
Imports S9_Classe_Dados.Extencoes

Imports S9_Funcoes
Imports S9_Funcoes.Modulos
Imports S9_Funcoes.Objetos

Imports S9_Ambiente
Imports S9_Ambiente.Constantes
Imports S9_Ambiente.Ambiente
Imports S9_Ambiente.Estilos

Imports JaltaRioControls.Lista_de_Selecao
Imports JaltaRioControls.Scrollviewer
Imports JaltaRioControls.Picker
Imports JaltaRioControls.Grid

Imports System.Windows.Media.Effects
Imports System.Data.Entity
Imports System.Data.SqlClient

Imports System.Linq.Expressions

Imports TXTextControl
Imports System.ComponentModel


Imports S9_Sync_Classes.Classes.WebService


Partial Public Class Tela_ProdServ
       Inherits UserControl
       Implements ITela_Edicao_Local

#Region "Propriedades"

#Region "Controladores"

#End Region

#Region "Telas"
#End Region

#End Region


#Region "Interface"

       ''' <summary>
       ''' Routes a menu click by the name Funcoes.Menus.Retorna_Menu_Clicado returns for the
       ''' clicked item. A name that matches no Case does nothing and falls through to the cleanup
       ''' at the end.
       ''' </summary>
       Private Sub Menu_Opcoes_Clientes_Click(sender As Object, e As RoutedEventArgs)
           ' The conditions are joined with And, so all three are evaluated. A focused, enabled
           ' code field holding only spaces does not defer the click, because the trimmed length
           ' is zero.
           If _UC_Cadastrais.Codigo.IsFocused _
           And _UC_Cadastrais.Codigo.IsEnabled _
           And _UC_Cadastrais.Codigo.Text.Trim.Length > 0 Then

               ' Only one replay handler is attached at a time. If the click is deferred again
               ' while one is pending, the existing handler is kept and no second one is stacked.
               If Chama_Click_Menu_Item Is Nothing Then
                   ' The lambda captures the original e, so the replayed call reads the same
                   ' OriginalSource and resolves the same menu item.
                   Chama_Click_Menu_Item = New Editar_TerminouEventHandler(Sub() Menu_Opcoes_Clientes_Click(Me, e))
                   AddHandler Editar_Terminou, Chama_Click_Menu_Item
               End If

               ' Moving focus off the code field lets its editing finish before any menu action
               ' runs. The click itself is dropped here and runs again only through the handler on
               ' Editar_Terminou.
               _UC_Cadastrais.Codigo.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
               Exit Sub
           End If

           ' OriginalSource must be a JaltaRioMenuItem, or this assignment fails at runtime.
           Dim Menu As JaltaRioControls.JaltaRioMenuItem = e.OriginalSource
           Dim Menu_Nome As String = Funcoes.Menus.Retorna_Menu_Clicado(Menu)


           ' Throughout the cases, Ordem = 0 is treated as no record found or saved yet. Each such
           ' case shows the same warning and returns focus to the code field.
           Select Case Menu_Nome

               Case "MENU_COPIAR_CADASTRO"

                   ' Copying needs a loaded record and also Seguranca.Habilita_Corporate. Without
                   ' the latter, the dialog only explains the feature and then calls
                   ' Focar_Primeiro_Campo when it closes.
                   If Controlador_Produtos.Linha.Ordem = 0 Then
                       Dialogo.Exibir(Tela_Raiz,
                                      Tela_Em_Si,
                                      "Atenção",
                                      "Encontre ou grave um registro antes.",
                                      Foco_Apos_Fechar:=_UC_Cadastrais.Codigo)

                   ElseIf Seguranca.Habilita_Corporate = False Then
                       Dialogo.Exibir(Tela_Raiz,
                                      Tela_Em_Si,
                                      "Copiar Cadastro",
                                      "O Shop Control possibilita copiar as informações de um cadastro já existente para um novo cadastro." + vbCrLf + vbCrLf +
                                      Sistema.Mensagem_Padrao_Para_Corporate, CallBack:=AddressOf Focar_Primeiro_Campo)

                   Else
                       ' A new copy control is created on every click and given this screen as its
                       ' Tela_Pai.
                       Dim UC_Copiar As New UC_ProdServ_Copiar_Cadastro
                       UC_Copiar.Tela_Pai = Me
                       Modulo_Animacoes.Exibir_Tela(UC_Copiar, Tela_Raiz, Tela_Em_Si)
                   End If


               Case "MENU_CONFIGURAR_TELA"

                   ' _Permite_Abrir_Configuracao gates the configuration screen. When access is
                   ' allowed, the existing _Tela_Configura instance is shown again rather than a
                   ' new one being built per click.
                   If _Permite_Abrir_Configuracao = False Then

                       Dialogo.Exibir(Tela_Raiz,
                                  Tela_Em_Si,
                                  "Atenção",
                                  "O funcionário '" + Usuario_Atual.Instancia.Apelido + "' não tem permissão para abrir a tela de configurações.",
                                  Foco_Apos_Fechar:=B_Novo)
                       ' Returning here skips the end of this method, so Chama_Click_Menu_Item is
                       ' removed first.
                       If Chama_Click_Menu_Item IsNot Nothing Then
                           RemoveHandler Editar_Terminou, Chama_Click_Menu_Item
                           Chama_Click_Menu_Item = Nothing
                       End If
                       Exit Sub
                   End If

                   Modulo_Animacoes.Exibir_Tela(_Tela_Configura, Tela_Raiz, Tela_Em_Si)

               Case "MENU_ULTIMAS_MOVIMENTACOES"

                   If Controlador_Produtos.Linha.Ordem = 0 Then
                       Dialogo.Exibir(Tela_Raiz,
                                      Tela_Em_Si,
                                      "Atenção",
                                      "Encontre ou grave um registro antes.",
                                      Foco_Apos_Fechar:=_UC_Cadastrais.Codigo)

                   Else
                       ' A fresh controller built from the current Linha is stored on
                       ' Controlador_Produtos before the screen is constructed.
                       ' FocusLastMovementsBack is handed to Exibir_Tela as its last argument.
                       Controlador_Produtos.Controlador_Ultimas_Movimentacoes = New Classe_ProdServ_Ultimas_Movimentacoes(Controlador_Produtos.Linha)

                       _Tela_Ultimas_Movimentacoes = New ProdServUltimasMovimentacoesScreen(Me)
                       Modulo_Animacoes.Exibir_Tela(_Tela_Ultimas_Movimentacoes, Tela_Raiz, Tela_Em_Si, , , , , AddressOf FocusLastMovementsBack)
                   End If


               Case "MENU_ALTERAR_CODIGO"

                   ' Permission is checked before the record. A user without
                   ' PODE_ALTERAR_CODIGO_DE_PRODUTO therefore gets the permission message even
                   ' when no record is loaded.
                   If Controlador_Produtos.Controlador_Permissoes.PODE_ALTERAR_CODIGO_DE_PRODUTO() = False _
                   Then

                       Dialogo.Exibir(Tela_Raiz,
                                      Tela_Em_Si,
                                      "Atenção",
                                      "O funcionário '" + Usuario_Atual.Instancia.Apelido + "' não tem permissão para alterar o código.",
                                      Foco_Apos_Fechar:=_UC_Cadastrais.Codigo)


                   ElseIf Controlador_Produtos.Linha.Ordem = 0 Then
                       Dialogo.Exibir(Tela_Raiz,
                                      Tela_Em_Si,
                                      "Atenção",
                                      "Encontre ou grave um registro antes.",
                                      Foco_Apos_Fechar:=_UC_Cadastrais.Codigo)

                   Else
                       _Tela_Altera_Codigo = Instanciar_UC_ProdServ_Altera_Codigo()
                       _Tela_Altera_Codigo.Tela_Pai = Me
                       Modulo_Animacoes.Exibir_Tela(_Tela_Altera_Codigo, Tela_Raiz, Tela_Em_Si, , , , , AddressOf FocusNewCodeField)

                       ' The current code is written into Codigo_Atual of the code-change screen
                       ' after Exibir_Tela has been called for it.
                       _Tela_Altera_Codigo.Codigo_Atual.Text = Controlador_Produtos.Linha.Codigo
                   End If

               Case "MENU_ESTOQUE_ATUAL"

                   If Controlador_Produtos.Linha.Ordem = 0 Then
                       Dialogo.Exibir(Tela_Raiz,
                                      Tela_Em_Si,
                                      "Atenção",
                                      "Encontre ou grave um registro antes.",
                                      Foco_Apos_Fechar:=_UC_Cadastrais.Codigo)
                   Else
                       ' Only reached with a loaded record; the stock detail is then opened
                       ' through Abrir_Detalhe_Estoque.
                       Abrir_Detalhe_Estoque()
                   End If

               Case "MENU_ESTOQUE_INICIAL"

                   ' Unlike the other items, this one requires Ordem above zero and no unsaved
                   ' changes in DChecker.IsDirty. A loaded record with pending edits must be saved
                   ' first, and focus goes to B_Gravar.
                   If Controlador_Produtos.Linha.Ordem <= 0 OrElse DChecker.IsDirty Then
                       Dialogo.Exibir(Tela_Raiz,
                                      Tela_Em_Si,
                                      "Atenção",
                                      "Grave o registro antes de iniciar seu estoque.",
                                      Foco_Apos_Fechar:=B_Gravar)

                   Else
                       ' The checks run in order and the first match wins. For example, a saved
                       ' record of Tipo "V" gets the service message even if Controla_Estoque is
                       ' True. A record with Ordem 12, another Tipo, Controla_Estoque True and
                       ' existing movements stops at the movement check, and Estoque_Ja_Iniciado
                       ' is never consulted.
                       If Controlador_Produtos.Linha.Tipo = "G" Then

                           'Se foi iniciado pela 1 vez, não foi salvo mas o usuário clicou em iniciar estoque, tem que voltar para o registro.

                           Slider_Menu.Seleciona_UserControl(Of FractionalStockScreen)(Nothing)

                           ' Records of Tipo "G" and "E" are not started from this menu. The
                           ' dialog points to the button beside the Tipo field, and focus goes to
                           ' B_Grade or B_Edicao respectively.
                           Dialogo.Exibir(Tela_Raiz,
                                          Tela_Em_Si,
                                          "Atenção",
                                          "Para iniciar o estoque de produtos de grade, clique no ícone ao lado do campo 'Tipo'.",
                                          Foco_Apos_Fechar:=_UC_Cadastrais.B_Grade)

                       ElseIf Controlador_Produtos.Linha.Tipo = "E" Then

                           'Se foi iniciado pela 1 vez, não foi salvo mas o usuário clicou em iniciar estoque, tem que voltar para o registro.

                           Slider_Menu.Seleciona_UserControl(Of FractionalStockScreen)(Nothing)

                           Dialogo.Exibir(Tela_Raiz,
                                          Tela_Em_Si,
                                          "Atenção",
                                          "Para iniciar o estoque de produtos de edição, clique no ícone ao lado do campo 'Tipo'.",
                                          Foco_Apos_Fechar:=_UC_Cadastrais.B_Edicao)


                       ElseIf Controlador_Produtos.Linha.Tipo = "V" Then
                           Dialogo.Exibir(Tela_Raiz,
                                          Tela_Em_Si,
                                          "Atenção",
                                          "Cadastros do tipo serviço não possuem estoque para ser iniciado.",
                                          Foco_Apos_Fechar:=B_Gravar)

                       ElseIf Controlador_Produtos.Linha.Controla_Estoque = False _
                       Then

                           Dialogo.Exibir(Tela_Raiz,
                                          Tela_Em_Si,
                                          "Atenção",
                                          "A situação 'Controlar estoque desse produto' está desmarcada para este item. Favor verificar.",
                                          Foco_Apos_Fechar:=B_Gravar)

                       ElseIf Classe_Movimento_Item.Existe_Movimento_ProdServ(Controlador_Produtos.Linha.Ordem) Then

                           Dialogo.Exibir(Tela_Raiz,
                                          Tela_Em_Si,
                                          "Atenção",
                                          "Já foi realizada movimentação com este produto, portanto não será possível iniciar o estoque.",
                                          Foco_Apos_Fechar:=_UC_Cadastrais.Nome)


                       ElseIf Controlador_Produtos.Estoque_Ja_Iniciado Then

                           Dialogo.Exibir(Tela_Raiz,
                                          Tela_Em_Si,
                                          "Atenção",
                                          "O estoque deste produto já foi iniciado.",
                                          Foco_Apos_Fechar:=_UC_Cadastrais.Nome)

                       Else

                           ' A new Classe_ProdServ_Estoque_Inicial is set on the controller before
                           ' InitialStockScreen is built with this screen, so the controller is in
                           ' place when the screen is created.
                           Controlador_Produtos.Controlador_Estoque_Inicial = New Classe_ProdServ_Estoque_Inicial

                           _Tela_Estoque_Inicial = New InitialStockScreen(Me)
                           Modulo_Animacoes.Exibir_Tela(_Tela_Estoque_Inicial, Tela_Raiz, Tela_Em_Si)
                       End If

                   End If

               Case "MENU_DOCUMENTOS"

                   If Controlador_Produtos.Linha.Ordem = 0 Then
                       Dialogo.Exibir(Tela_Raiz,
                                      Tela_Em_Si,
                                      "Atenção",
                                      "Encontre ou grave um registro antes.",
                                      Foco_Apos_Fechar:=_UC_Cadastrais.Codigo)
                       ' Returning here skips the end of this method, so Chama_Click_Menu_Item is
                       ' removed first.
                       If Chama_Click_Menu_Item IsNot Nothing Then
                           RemoveHandler Editar_Terminou, Chama_Click_Menu_Item
                           Chama_Click_Menu_Item = Nothing
                       End If
                       Exit Sub
                   Else
                       ' The documents screen gets its own Classe_Documentos controller, with a
                       ' filter built by passing False. Tela_Documentos_Fechou_Tela is attached to
                       ' its Fechou_Tela event before the screen is shown.
                       Dim Tela_Busca As New DocumentRegistrationScreen

                       Tela_Busca.Controlador = New Classe_Documentos
                       Tela_Busca.Controlador.Controlador_Filtro = New S9_Classes.Classe_Documentos_Filtros(False)

                       AddHandler Tela_Busca.Fechou_Tela, AddressOf Tela_Documentos_Fechou_Tela

                       ' With no Tela_Pai, the filter's Ordem_Prod_Serv and the hosting containers
                       ' come from this screen. Otherwise they come from Tela_Pai, including its
                       ' controller's Linha.Ordem. The owning Window is then searched from
                       ' Tela_Pai's visual tree.
                       If Tela_Pai Is Nothing Then
                           Tela_Busca.Controlador.Controlador_Filtro.Ordem_Prod_Serv = Controlador_Produtos.Linha.Ordem

                           Tela_Busca.Exibir_Sem_Tela_Busca(Tela_Raiz,
                                           Tela_Em_Si,
                                           JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Window)(Me),
                                           True,
                                           _Menu_Pai)

                       Else
                           Tela_Busca.Controlador.Controlador_Filtro.Ordem_Prod_Serv = Tela_Pai.Controlador.Linha.Ordem

                           Tela_Busca.Exibir_Sem_Tela_Busca(Tela_Pai.Tela_Raiz,
                                           Tela_Pai.Tela_Em_Si,
                                           JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Window)(Tela_Pai),
                                           True,
                                           _Menu_Pai)
                       End If
                   End If

           End Select

           ' This is the normal exit path. Detaching the replay handler here means a deferred
           ' click is replayed once, and a later Editar_Terminou will not repeat it.
           If Chama_Click_Menu_Item IsNot Nothing Then
               RemoveHandler Editar_Terminou, Chama_Click_Menu_Item
               Chama_Click_Menu_Item = Nothing
           End If
       End Sub


       ''' <summary>
       ''' Opens ProdServStockView for the current Linha with FocusClientOptionsMenu as its
       ''' callback. It is hosted in Tela_Pai's Tela_Raiz and Tela_Em_Si when a parent is set, and
       ''' in this screen's own containers otherwise.
       ''' </summary>
       Private Sub Abrir_Detalhe_Estoque()

           Dim UC As New ProdServStockView(Controlador_Produtos.Linha, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Applicacao)
           UC.Callback = AddressOf FocusClientOptionsMenu

           If Tela_Pai Is Nothing Then
               Modulo_Animacoes.Exibir_Tela(UC, Tela_Raiz, Tela_Em_Si)

           Else
               Modulo_Animacoes.Exibir_Tela(UC,
                                            Tela_Pai.Tela_Raiz,
                                            Tela_Pai.Tela_Em_Si)

           End If

       End Sub

       ''' <summary>
       ''' Runs when the code-change screen raises Cancelou_Alteracao. It only takes that screen
       ''' down through Remove_Tela_Alterar_Codigo, and the product code is left unchanged.
       ''' </summary>
       Private Sub _Tela_Altera_Codigo_Cancelou_Alteracao() Handles _Tela_Altera_Codigo.Cancelou_Alteracao
		Remove_Tela_Alterar_Codigo()
	End Sub

#End Region

End Class
