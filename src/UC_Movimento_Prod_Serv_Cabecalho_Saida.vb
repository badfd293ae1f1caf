' Finishes adding or editing a product or service line on an outgoing movement and prepares a
' fresh line for the next entry. Concluir_Adicionar saves the item through Controlador_Movimento
' unless it is already saved, and copies the technician details into the _Detalhes_Tecnico fields.
' It then resets the item line with Nova_Linha and fills in defaults from the client, the header
' sellers and the commissioned party. Finally it writes the kept technicians back into the new
' line, records a finish time and moves focus to the next control.
Imports Ex_Enumeradores = JaltaRio_Funcoes.Ex_Enumeradores
Imports S9_Ambiente.Enumerador
Imports S9_Classes
Imports System.Windows.Input

Partial Public Class UC_Movimento_Prod_Serv_Cabecalho_Saida

    Inherits UC_Movimento_Prod_Serv_Cabecalho

    ''' <summary>
    ''' _Ja_Salvo set to True skips saving, so only the reset for the next item runs. A nonzero
    ''' Numero_Linha means the item is already stored and gets edited; zero means it is new and gets
    ''' added.
    ''' </summary>
    Public Overloads Async Function Concluir_Adicionar(_Ja_Salvo As Boolean, _Item As Movimento_Item_Saida) As Task

        Dim _Detalhes_Tecnico1 As Classe_Codigo_Ordem
        Dim _Detalhes_Tecnico2 As Classe_Codigo_Ordem

        Try

            If Not _Ja_Salvo Then
                If _Item.Linha_Banco_Dados.Numero_Linha <> 0 Then
                    Me.Controlador_Movimento.Edita_Prod_Serv(_Item)
                Else
                    ' Only a newly added item refreshes the efetivação area and scrolls the item
                    ' list; an edit does neither.
                    Await Me.Controlador_Movimento.Adiciona_Prod_Serv(_Item)
                    If S9_Ambiente.Ambiente.Fiscal.Geral.Executando_Fiscal Then
                        Me.Tela_Pai.Mostra_Oculta_Efetivacao()
                    End If
                    Me.Tela_Pai.UC_Movimento_Prod_Serv.Descer_Lista_Itens()
                End If
            End If

            ' Salva os valores do detalhe técnico
            If (Controlador_Movimento.Configuracoes_Movimento.PERMITIR_SERVICOS AndAlso Me.Controlador_Configuracoes_Prod_Serv_Cabecalho.MANTER_TECNICO1 AndAlso (_Item.Linha_Banco_Dados.Tipo = Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Serv_Det_Tecnico))) Then
                ' A missing detail or a null Valor_Salvar clears the kept technician, so the next
                ' line starts without one.
                If _Item.Detalhe_Tecnico1 Is Nothing OrElse _Item.Detalhe_Tecnico1.Valor_Salvar Is Nothing Then
                    Me._Detalhes_Tecnico1 = Nothing
                Else
                    _Detalhes_Tecnico1 = New Classe_Codigo_Ordem
                    _Detalhes_Tecnico1.Codigo = _Item.Detalhe_Tecnico1.Valor_Chave
                    _Detalhes_Tecnico1.Ordem = _Item.Detalhe_Tecnico1.Valor_Salvar
                    _Detalhes_Tecnico1.Nome = _Item.Detalhe_Tecnico1.Valor_Detalhe
                    Me._Detalhes_Tecnico1 = _Detalhes_Tecnico1
                End If
            End If
            ' Same capture as for technician 1, driven by MANTER_TECNICO2.
            If (Controlador_Movimento.Configuracoes_Movimento.PERMITIR_SERVICOS AndAlso Me.Controlador_Configuracoes_Prod_Serv_Cabecalho.MANTER_TECNICO2 AndAlso (_Item.Linha_Banco_Dados.Tipo = Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Serv_Det_Tecnico))) Then
                If _Item.Detalhe_Tecnico2 Is Nothing OrElse _Item.Detalhe_Tecnico2.Valor_Salvar Is Nothing Then
                    Me._Detalhes_Tecnico2 = Nothing
                Else
                    _Detalhes_Tecnico2 = New Classe_Codigo_Ordem
                    _Detalhes_Tecnico2.Codigo = _Item.Detalhe_Tecnico2.Valor_Chave
                    _Detalhes_Tecnico2.Ordem = _Item.Detalhe_Tecnico2.Valor_Salvar
                    _Detalhes_Tecnico2.Nome = _Item.Detalhe_Tecnico2.Valor_Detalhe
                    Me._Detalhes_Tecnico2 = _Detalhes_Tecnico2
                End If
            End If

            ' Esconde os campos, setando como nao visualizar
            Me.Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_PROD_SERV_TECNICO1 = False
            Me.Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_PROD_SERV_TECNICO2 = False
            Me.Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_CHECK_SERVICO_CONCLUIDO = False
            Me.Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_FCI = False

            ' Inicializando campos
            Dim _Ordem_Tabela_Preco As Integer = _Item.Linha_Banco_Dados.Ordem_Tabela_Preco
            Me.Controlador_Movimento.Controlador_Itens.Nova_Linha()
            If (Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco <> 0) Then
                _Ordem_Tabela_Preco = Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco
            End If

            ' Zero and empty defaults remain for seller 2 and the commissioned party when their
            ' per-item fields are visible; only seller 1 takes values from the item.
            Dim _Ordem_Vendedor_1 As Integer = 0
            Dim _Codigo_Vendedor_1 As Integer = 0
            Dim _Apelido_Vendedor_1 As String = ""
            Dim _Ordem_Vendedor_2 As Integer = 0
            Dim _Codigo_Vendedor_2 As Integer = 0
            Dim _Apelido_Vendedor_2 As String = ""
            Dim _Ordem_Comissionado As Integer = 0
            Dim _Codigo_Comissionado As Integer = 0
            Dim _Nome_Comissionado As String = ""

            ' Se nao tiver visualizando o campo na configuração, usa o vendedor do cabeçalho do movimento
            If (Me.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_VENDEDOR1 = False) Then
                _Ordem_Vendedor_1 = Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem
                _Codigo_Vendedor_1 = Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Codigo
                _Apelido_Vendedor_1 = Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Apelido
            Else
                _Ordem_Vendedor_1 = _Item.Linha_Banco_Dados.Ordem_Vendedor
                _Codigo_Vendedor_1 = _Item.Linha_Banco_Dados.Codigo_Vendedor
                _Apelido_Vendedor_1 = _Item.Linha_Banco_Dados.Nome_Vendedor
            End If

            If (Me.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_VENDEDOR2 = False) Then
                _Ordem_Vendedor_2 = Me.Controlador_Movimento.Controlador_Vendedor_2.Linha.Ordem
                _Codigo_Vendedor_2 = Me.Controlador_Movimento.Controlador_Vendedor_2.Linha.Codigo
                _Apelido_Vendedor_2 = Me.Controlador_Movimento.Controlador_Vendedor_2.Linha.Apelido
            End If

            If (Me.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_COMISSIONADO = False) Then
                _Ordem_Comissionado = Me.Controlador_Movimento.Controlador_Comissionado.Linha.Ordem
                _Codigo_Comissionado = Me.Controlador_Movimento.Controlador_Comissionado.Linha.Codigo
                _Nome_Comissionado = Me.Controlador_Movimento.Controlador_Comissionado.Linha.Nome
            End If

            ' The argument order matters: the four orders come first, then the code and name pairs
            ' for seller 1, seller 2 and the commissioned party.
            Me.Controlador_Movimento.Controlador_Itens.Inicializa_Padroes_Linha(_Ordem_Tabela_Preco,
                _Ordem_Vendedor_1, _Ordem_Vendedor_2, _Ordem_Comissionado, _Codigo_Vendedor_1,
                _Apelido_Vendedor_1, _Codigo_Vendedor_2, _Apelido_Vendedor_2, _Codigo_Comissionado,
                _Nome_Comissionado)

            ' Carregando os campos do Detalhe Técnico
            If (Me.Controlador_Movimento.Configuracoes_Movimento.PERMITIR_SERVICOS AndAlso Me.Controlador_Configuracoes_Prod_Serv_Cabecalho.MANTER_TECNICO1 AndAlso (Me._Detalhes_Tecnico1 IsNot Nothing)) Then
                ' Desabilita_Buscas stays True while the three values are written and is cleared
                ' afterwards. This lets the stored order, code and name be placed together in one
                ' step.
                Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Tecnico1.Desabilita_Buscas = True
                Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Tecnico1.Valor_Salvar = Me._Detalhes_Tecnico1.Ordem
                Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Tecnico1.Valor_Chave = Me._Detalhes_Tecnico1.Codigo
                Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Tecnico1.Valor_Detalhe = Me._Detalhes_Tecnico1.Nome
                Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Tecnico1.Desabilita_Buscas = False
            End If
            If (Me.Controlador_Movimento.Configuracoes_Movimento.PERMITIR_SERVICOS AndAlso Me.Controlador_Configuracoes_Prod_Serv_Cabecalho.MANTER_TECNICO2 AndAlso (Me._Detalhes_Tecnico2 IsNot Nothing)) Then
                Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Tecnico2.Desabilita_Buscas = True
                Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Tecnico2.Valor_Salvar = Me._Detalhes_Tecnico2.Ordem
                Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Tecnico2.Valor_Chave = Me._Detalhes_Tecnico2.Codigo
                Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Tecnico2.Valor_Detalhe = Me._Detalhes_Tecnico2.Nome
                Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Tecnico2.Desabilita_Buscas = False
            End If

            If (Me.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_VENDEDOR1) Then
                If (_Ordem_Vendedor_1 = 0) Then
                    _Ordem_Vendedor_1 = Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem
                End If
                If (Me.Controlador_Movimento.Controlador_Itens.Linha.Controlador_Vendedor_1.Linha.Ordem <> _Ordem_Vendedor_1) Then
                    Me.Controlador_Movimento.Controlador_Itens.Linha.Controlador_Vendedor_1.Acha1_Movimento_Ordem(_Ordem_Vendedor_1)
                End If
            End If

            Dim _Momento As TimeSpan
            Dim _Data_Hora As DateTime
            _Data_Hora = Now
            _Momento = _Data_Hora.TimeOfDay
            ' Stores the time of day in milliseconds in a shared field. For example, 10:00:00.250
            ' gives 36000250. The largest possible value, 86399999, fits in an Integer.
            MovementScreenBase.Momento_Fim = CInt(_Momento.TotalMilliseconds)

            Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
            ' Switches the parent screen's wildcard area to the details summary, passing no
            ' arguments.
            Me._Tela_Pai.Trocar_Coringa(Of UC_Movimento_Detalhes_Resumo)(Nothing, Nothing)

        Catch Ex As Exception
            ' Any failure, including one from the awaited add, is shown as a dialog and not
            ' rethrown, so the returned Task still completes normally.
            Me.Exibir_Dialogo("Atenção", Ex.Message, Nothing, False, Nothing, False)
        End Try

    End Function

End Class
