' Implements the editing side of the product/service screen: starting a blank record, loading an
' existing one, enabling tabs, rewriting a product's code, and forwarding price-calculation
' clicks. Loading flows through Editar, then Inicia_Edicao, then a RecordLookupHandler, which
' concludes through Conclui_Edicao; that either falls back to Novo or restores post-its and tabs.
' All methods share Controlador_Produtos.Linha, where Ordem = 0 means no saved record is loaded.
' DChecker is paused while the screen is being filled and restarted or unpaused by Novo or
' Conclui_Edicao, so a pause set here must always be released later.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports JaltaRioControls

Partial Public Class Tela_ProdServ
    Inherits System.Windows.Controls.UserControl
    Implements ITela_Edicao_Local

#Region "Variaveis de Tela"

    'Codigos para controlar gravação de dados que precisam ser salvos quando sai da tela

#End Region

#Region "Controles"

#End Region

#Region "Tela_Altera_Codigo"

    ''' <summary>
    ''' Writes the confirmed new code to the database, then mirrors it on screen. For grade items
    ''' ("G") every grade row's code is rebuilt from the new code plus the size and colour codes.
    ''' </summary>
    Private Sub _Tela_Altera_Codigo_Confirmou_Alteracao(Valor As String) Handles _Tela_Altera_Codigo.Confirmou_Alteracao

        ' The previous code is captured before any change so the log line can name both codes.
        Dim C_Original = Controlador_Produtos.Linha.Codigo

        Using BD = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)

            Dim Registro_Alterar = BD.Set(Of Prod_Serv)().Where(Function(P) P.Ordem = Controlador_Produtos.Linha.Ordem).FirstOrDefault

            Registro_Alterar.Codigo = Valor
            ' The sort key is regenerated from the new code so ordering follows the change.
            Registro_Alterar.Codigo_Ordenacao = Classe_ProdServ.Gera_Ordenacao(Valor)

            If Controlador_Produtos.Linha.Tipo = "G" Then
                ' Verifica se possui tamanhos comadastro de barra diferente com o codigo diferente de referencia+tamanho+cor

                For Each Alterar In (From G In BD.Set(Of Prod_Serv_Grade)()
                                     Join C In BD.Set(Of Cores)() On G.Ordem_Cor Equals C.Ordem
                                     Join T In BD.Set(Of Tamanhos)() On G.Ordem_Tamanho Equals T.Ordem
                                     Where G.Ordem_Prod_Serv = Controlador_Produtos.Linha.Ordem
                                     Select Grade = G,
                                        Codigo_Cor = C.Codigo,
                                        Codigo_Tamanho = T.Codigo).ToArray

                    With Alterar.Grade
                        ' Each part is left-padded with zeros and cut to its last three
                        ' characters. For example, Valor "ABC", size "2" and colour "15" give
                        ' "ABC002015", and a size "1234" would contribute only "234".
                        .Codigo = Valor & Right("000" & Alterar.Codigo_Tamanho, 3) & Right("000" & Alterar.Codigo_Cor, 3)
                    End With
                Next
            End If

            ' One SaveChanges call persists the product and all its grade rows together.
            BD.SaveChanges()
        End Using

        ' The in-memory row and the code field are updated only after the save, so the screen
        ' matches what was stored.
        Controlador_Produtos.Linha.Codigo = Valor

        _UC_Cadastrais.Codigo.Text = Valor

        Grava_Log("Alterou o código do produto " & C_Original & " para " & Valor & " - " & Titulo_Log, Tipo_Log.Alteração_Codigo)

        Remove_Tela_Alterar_Codigo()

    End Sub

#End Region


#Region "Calculo Preço"

    ''' <summary>
    ''' Both help buttons do nothing while the price-calculation panel has not been created.
    ''' </summary>
    Private Sub B_Calculo_Sebrae_Click(sender As Object, e As RoutedEventArgs) Handles B_Calculo_Sebrae.Click
        If Not _UC_Calculo_Preco Is Nothing Then _UC_Calculo_Preco.Chamar_Tela_Calculo_Sebrae()
    End Sub

    Private Sub B_Ajuda_SEBRAE_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_SEBRAE.MouseUp
        If Not _UC_Calculo_Preco Is Nothing Then _UC_Calculo_Preco.Chamar_Popup_Ajuda_Sebrae(B_Ajuda_SEBRAE)
    End Sub

#End Region

#Region "Metodos Padroes"
    ''' <summary>
    ''' Novo_Codigo 0 starts a fresh blank record. Any other value only places that code into the
    ''' current row, as Conclui_Edicao does when a lookup found nothing. An early exit returns the
    ''' default False.
    ''' </summary>
    Public Function Novo(Optional Verificar_DChecker As Boolean = False,
                         Optional Novo_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo

        If Verificar_DChecker Then
            If Not Confirma_Cancelar_Alteracoes() Then Exit Function
        End If

        ' When the control is detached, the parent screen is asked to show the editing view first.
        If Parent Is Nothing Then
            _Tela_Pai.Exibe_Tela_Edicao()
        End If

        Cancela_Tudo()
        ' Persistent fields are saved before the clearing that follows and restored at the end by
        ' Retorna_Dados_Persistentes.
        Guarda_Dados_Persistentes()

        B_Gravar.Ocultar_Gravado()
        Busca_Lateral.Limpar(True)

        Foto_Cabecalho.Imagem = Nothing

        Foto_Padrao.Visibility = Visibility.Visible

        _UC_Cadastrais.Codigo.IsEnabled = True

        S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)

        Foto_Cabecalho.Visibility = Visibility.Collapsed

        ' Only a true blank start pauses DChecker, returns to the first tab and creates a new row.
        If Novo_Codigo = 0 Then
            DChecker.Pausado = True

            Slider_Menu.Seleciona_UserControl(Of FractionalStockScreen)(Aba_Cadastrais.UserControl, Nothing)

            Ajusta_Menu_Slider()

            Controlador_Produtos.Nova_Linha(False)

        End If

        _UC_Estoque.Estoque_Ideal.Valor = 0
        _UC_Estoque.Estoque_Minimo.Valor = 0

        _UC_Cadastrais.Exibe_Botao_Tipo(Nothing)

        Codigo_Produto_Editar = String.Empty

        'Reeniciando as verificaçõe de PostIt.
        _Ultima_Verificacao_Data_Cadastro = Nothing
        _Ultima_Verificacao_Estoque = Nothing

        'A retirada dos Post-its estava impedindo que na troca de produtos, fosse removido o postit da aba anterior.
        Retira_PostIt_Dt_Cadastro()
        Retira_PostIt_Estoque()

        Controlador_Produtos.Linha.Codigo = Novo_Codigo
        Setar_Foco(Novo_Codigo, Ignorar_Foco)
        Slider_Menu_SelectionChanged()

        ' DChecker is unpaused in every path but restarted only for a blank start.
        DChecker.Pausado = False
        If Novo_Codigo = 0 Then
            DChecker.Start()
        End If
        Retorna_Dados_Persistentes()
        Return True

    End Function

    ''' <summary>
    ''' Reads the item Valor_Localizar (its Ordem when Usar_Ordem, else its code) for editing, unless the user keeps
    ''' the pending changes. Procura_Codigo "0": an item not found is told and a blank one started.
    ''' </summary>
    Public Sub Editar(Valor_Localizar As Object, Optional Volta_Primeira_Aba As Boolean = True, Optional Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar
        ' Nothing changes if the user keeps pending edits. Otherwise the screen is cleared and
        ' paused before the lookup runs.
        If Not Confirma_Cancelar_Alteracoes() Then Exit Sub
        _Editando = True
        Inicia_Edicao()
        If Volta_Primeira_Aba Then Slider_Menu.Seleciona_UserControl(Of FractionalStockScreen)(Aba_Cadastrais.UserControl, Nothing)
        ' Usar_Ordem is passed as IsNew; the lookup handler performs both the search and the
        ' conclusion.
        Dim Busca As New RecordLookupHandler With {.Screen = Me, .Value = Procura_Codigo, .OriginalValue = Valor_Localizar, .IsNew = Usar_Ordem}
        Busca.LookupRecordOrNotify()
        Busca.ConcludeEditing()
    End Sub

    ''' <summary>
    ''' Clears the screen and pauses DChecker. The pause lasts until Conclui_Edicao or Novo releases
    ''' it.
    ''' </summary>
    Public Sub Inicia_Edicao()
        Cancela_Tudo()

        'Retirada dos Post-Its para que eles não apareçam na halça de carregando
        Retira_PostIt_Dt_Cadastro()
        Retira_PostIt_Estoque()

        DChecker.Pausado = True
        S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)
        Foto_Cabecalho.Visibility = Visibility.Collapsed
    End Sub

    Public Sub Conclui_Edicao(ByVal Procura_Codigo As Object, Optional Ignorar_Novo As Boolean = False)

        ' Ordem 0 means the lookup loaded no record.
        If Controlador_Produtos.Linha.Ordem = 0 Then
            ' When the next-code button was pressed, that action takes over and the rest of the
            ' conclusion is skipped.
            If _UC_Cadastrais.Botao_Proximo_Codigo_Pressionado Then
                _UC_Cadastrais.Codigo_Clicou_Proximo_Codigo()
                Exit Sub
            Else
                If Not Ignorar_Novo Then
                    ' Novo is given the searched code and told to ignore focus.
                    Novo(False, Procura_Codigo, True)
                Else
                    DChecker.Pausado = False
                End If
            End If

        Else
            ' A record was found, so change tracking restarts and the code field is locked at 199.
            DChecker.Start()

            If Aba_Cadastrais.IsSelected Then
                'Recoloca os PostIts
                Coloca_PostIt_Dt_Cadastro()
                Coloca_PostIt_Estoque()
            End If

            _UC_Cadastrais.Codigo.IsEnabled = False
            Ajusta_Menu_Slider()


            If Not Ignorar_Novo Then Setar_Foco(Procura_Codigo, Ignorar_Novo)

        End If

        _UC_Estoque.Estoque_Ideal.Valor = 0
        _UC_Estoque.Estoque_Minimo.Valor = 0

        Foto_Cabecalho.Visibility = Visibility.Visible

        ' If any item type is disabled in the configuration, the type controls are refreshed.
        If Controlador_Produtos.Configuracao.TIPO_SERIE = False Or
            Controlador_Produtos.Configuracao.TIPO_LOTE = False Or
            Controlador_Produtos.Configuracao.TIPO_EDICAO = False Or
            Controlador_Produtos.Configuracao.TIPO_GRADE = False Or
            Controlador_Produtos.Configuracao.TIPO_SERVICO = False Then
            _UC_Cadastrais.Mudou_Linha_Tipo()

        End If
    End Sub

    ''' <summary>
    ''' Tab availability depends on whether a record is saved. Unsaved records get only the tax tab,
    ''' and only when a tax field is mandatory and Corporate is enabled.
    ''' </summary>
    Public Sub Ajusta_Menu_Slider()

        If Controlador_Produtos.Linha.Ordem = 0 Then

            Slider_Menu.Habilita_Desabilita_Items(Of FractionalStockScreen)(False, Nothing)

            If Not _Servico Then
                If ((Controlador_Produtos.Configuracao.OBRIGA_NCM Or Controlador_Produtos.Configuracao.OBRIGA_CLASSE_IMPOSTO_ENTRADA Or Controlador_Produtos.Configuracao.OBRIGA_CLASSE_IMPOSTO_SAIDA) And Ambiente.Seguranca.Habilita_Corporate) Then
                    Slider_Menu.Retorna_Item(Of ProdServImpostosPanel)(Nothing).IsEnabled = True
                    Controlador_Produtos.Inicializa_Controlador_Aba_Impostos()
                End If
            Else
                ' Services use NBS instead of NCM for this check.
                If ((Controlador_Produtos.Configuracao.OBRIGA_NBS Or Controlador_Produtos.Configuracao.OBRIGA_CLASSE_IMPOSTO_ENTRADA Or Controlador_Produtos.Configuracao.OBRIGA_CLASSE_IMPOSTO_SAIDA Or Controlador_Produtos.Configuracao.OBRIGA_NBS) And Ambiente.Seguranca.Habilita_Corporate) Then
                    Slider_Menu.Retorna_Item(Of ProdServImpostosPanel)(Nothing).IsEnabled = True
                    Controlador_Produtos.Inicializa_Controlador_Aba_Impostos()
                End If
            End If

        Else

            Slider_Menu.Habilita_Desabilita_Items(True, Nothing)

            ' For saved services, the stock, location, fraction, audit, industry and photo tabs
            ' are disabled. If the selected tab becomes disabled, the first available tab is
            ' selected.
            Slider_Menu.Retorna_Item(Of ProdServLocalizacaoPanel)(Nothing).IsEnabled = Not _Servico
            Slider_Menu.Retorna_Item(Of ProductFractionView)(Nothing).IsEnabled = Not _Servico
            Slider_Menu.Retorna_Item(Of MinIdealStockControl)(Nothing).IsEnabled = Not _Servico
            Slider_Menu.Retorna_Item(Of ProdServAuditScreen)(Nothing).IsEnabled = Not _Servico
            Slider_Menu.Retorna_Item(Of IndustryPanel)(Nothing).IsEnabled = Not _Servico
            Slider_Menu.Retorna_Item(Of ProductPhotosControl)(Nothing).IsEnabled = Not _Servico

            'Volta primeira aba caso esteja desabilitada.
            If Not Slider_Menu.SelectedItem Is Nothing AndAlso Not CType(Slider_Menu.SelectedItem, JaltaRioControls.JaltaRioSliderItem).IsEnabled Then Slider_Menu.Seleciona_Primeiro_Disponivel()


        End If

    End Sub

#End Region

End Class
