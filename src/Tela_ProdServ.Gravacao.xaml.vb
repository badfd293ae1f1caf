' Handles the save button's validation event for the product/service record screen: it checks that
' the user may add or alter, asks for confirmations, saves the record, then updates the screen,
' the recent-access list and the logs. Snapshots of which entity properties are modified are taken
' before Gravar_Linha runs, so the detailed log written afterwards still knows what the user
' changed. Failure is reported to the button by setting e.Ocorreu_Erro. Each typed exception is
' mapped to the field control that caused it, and one final dialog shows the message next to that
' control.
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Classe_Dados.Excecoes
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Funcoes.Seguranca
Imports S9_Utilitarios_Dados

Partial Public Class Tela_ProdServ
    Inherits System.Windows.Controls.UserControl

#Region "Validações de Gravação"

    ''' <summary>
    ''' Runs in a fixed order: permission check, confirmations, pre-save snapshots, Gravar_Linha,
    ''' post-save UI and logging. Every early exit sets e.Ocorreu_Erro except the successful Exit
    ''' Sub at the end of the Try, and only the catch branches fall through to the closing dialog.
    ''' </summary>
    Protected Overridable Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        ' These defaults are what the closing dialog uses when a catch branch does not overwrite
        ' them; an unmatched Nome_Campo leaves the dialog anchored to B_Novo.
        Dim Msg_Ocorrencia As String = ""
        Dim Ctrl_Bar As System.Windows.UIElement = B_Novo
        ' Records which sub-screen holds the failing field; the catch branches reassign it
        ' alongside Ctrl_Bar.
        Dim UC_Ativo As UserControl = _UC_Cadastrais

        Try

            ' Captured before saving, so the later recents update and the log branches still know
            ' whether the record started as new (Ordem 0) even after Gravar_Linha runs.
            Dim ind_Novo As Boolean = _Controlador_Produtos.Linha.Ordem = 0

            ' Verificando Segurança
            Dim Ind_Segurança As Boolean
            ' The security function checked depends on the mode: Cadastro_Add for a new record,
            ' Cadastro_Alterar for an existing one, both on the "Prod_Serv" resource for the
            ' current user.
            If ind_Novo Then
                ' Adicionar Novo Item
                Ind_Segurança = Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Prod_Serv", Classe_Segurancas.Tipo_Funcao.Cadastro_Add, B_Gravar)

            Else
                ' Alterar Item
                Ind_Segurança = Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Prod_Serv", Classe_Segurancas.Tipo_Funcao.Cadastro_Alterar, B_Gravar)
            End If
            ' A denied permission stops the save with no message from this method and skips the
            ' closing dialog, because Exit Sub leaves before the code after End Try.
            If Ind_Segurança = False Then
                e.Ocorreu_Erro = True
                Exit Sub
            End If

            ' ****************************************" Coloca na Lista de Recentes "*************************************************
            If _Controlador_Produtos.Linha.Ordem = 0 Then       ' Se ordem for zero é um novo registro
                ' The recents list belongs to the parent screen, so nothing is updated when the
                ' screen has no parent. The filter matches entries whose Numero_Transacao equals
                ' the current Ordem, which in this branch is 0.
                If Not Tela_Pai Is Nothing Then
                    Dim Registro As IEnumerable(Of Ultimos_Acessos) = From c As Ultimos_Acessos In Tela_Pai.Controlador_Recentes.Lista
                                                                      Where c.Numero_Transacao = _Controlador_Produtos.Linha.Ordem
                    ' When an entry matches, its displayed text is set to the current name and the
                    ' access is recorded again under the same Ordem.
                    If Registro.Count > 0 Then
                        Registro.First.Codigo_String = _Controlador_Produtos.Linha.Nome
                        Tela_Pai.Controlador_Recentes.Grava_Acesso(_Controlador_Produtos.Linha.Ordem, _Controlador_Produtos.Linha.Nome)
                    End If
                End If
            End If
            ' **********************************" Coloca na Lista de Recentes "*************************************************

            ' Montando Log se o Grava Log 'Gravar_Log_Mais_Detalhado' estiver marcada
            Dim Ind_Alterou_Estoque As Boolean = False
            ' All these flags stay False unless detailed logging is on for the current branch. In
            ' that case the per-field log lines further down are never written, even when a field
            ' changed.
            Dim Ind_Alterou_Preco_Fracionado_Casas_Decimais As Boolean = False
            Dim Ind_Alterou_Qtde_Fracionada_Casas_Decimais As Boolean = False
            Dim Ind_Alterou_Nao_Incluir_Tabela As Boolean = False
            Dim Ind_Alterou_Uso_Interno As Boolean = False
            Dim Ind_Alterou_Inativo As Boolean = False
            Dim Ind_Alterou_Vendido_Por_Peso As Boolean = False
            Dim Ind_Alterou_Nao_Imprimir_Etiqueta As Boolean = False
            Dim Ind_Alterou_Permite_Complemento As Boolean = False
            Dim Ind_Alterou_Bloqueado_Venda As Boolean = False
            Dim Ind_Alterou_Bloqueado_Movimento As Boolean = False
            Dim Ind_Alterou_Permite_Fracionamento As Boolean = False
            Dim Ind_Alterou_Preco_Faixa As Boolean = False
            Dim Ind_Alterou_Estoque_Minimo As Boolean = False
            ' Modified flags are read here, before Gravar_Linha, so they reflect the edits pending
            ' at validation time rather than the state after saving.
            If Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado = True Then
                ' Takes the first Modified entry in the line context; with no pending change the
                ' entry is Nothing and every flag stays False.
                Dim Entidades As IEnumerable(Of DbEntityEntry) = From c In Controlador_Produtos.Contexto_Linha.ChangeTracker.Entries Where c.State = EntityState.Modified
                Dim Entidade As DbEntityEntry = Entidades.FirstOrDefault
                If Not Entidade Is Nothing Then
                    ' Property names are passed as strings and must match the entity's property
                    ' names; DbEntityEntry.Property throws for an unknown name, and that exception
                    ' would end up in the generic catch.
                    Ind_Alterou_Estoque = Entidade.Property("Controla_Estoque").IsModified
                    Ind_Alterou_Preco_Fracionado_Casas_Decimais = Entidade.Property("Preco_Fracionado_Casas_Decimais").IsModified
                    Ind_Alterou_Qtde_Fracionada_Casas_Decimais = Entidade.Property("Qtde_Fracionada_Casas_Decimais").IsModified
                    Ind_Alterou_Nao_Incluir_Tabela = Entidade.Property("Nao_Incluir_Tabela").IsModified
                    Ind_Alterou_Uso_Interno = Entidade.Property("Uso_Interno").IsModified
                    Ind_Alterou_Inativo = Entidade.Property("Inativo").IsModified
                    Ind_Alterou_Vendido_Por_Peso = Entidade.Property("Vendido_Por_Peso").IsModified
                    Ind_Alterou_Nao_Imprimir_Etiqueta = Entidade.Property("Nao_Imprimir_Etiqueta").IsModified
                    Ind_Alterou_Permite_Complemento = Entidade.Property("Permite_Complemento").IsModified
                    Ind_Alterou_Bloqueado_Venda = Entidade.Property("Bloqueado_Venda").IsModified
                    Ind_Alterou_Bloqueado_Movimento = Entidade.Property("Bloqueado_Movimento").IsModified
                    ' The log label "Permite Fracionamento" corresponds to the Fracionar_Permitido
                    ' property, not to a property with that name.
                    Ind_Alterou_Permite_Fracionamento = Entidade.Property("Fracionar_Permitido").IsModified
                    Ind_Alterou_Preco_Faixa = Entidade.Property("Preco_Faixa_Qtde").IsModified
                End If

                ' Minimum/ideal stock edits live in a separate context owned by
                ' Controlador_Estoque. Any Modified entry there counts as a change; with no stock
                ' controller loaded the flag stays False.
                If Not Controlador_Produtos.Controlador_Estoque Is Nothing Then
                    Ind_Alterou_Estoque_Minimo = (From c In Controlador_Produtos.Controlador_Estoque.Contexto_Lista.ChangeTracker.Entries
                              Where c.State = EntityState.Modified).Count > 0
                End If

            End If

            ' Validar Unidade_Venda quando Informar Ficha de Conteúdo Importado (Linha.FCI_Gerar_Calcular = True)
            If _Controlador_Produtos.Linha.FCI_Gerar_Calcular = True Then
                ' Because of the OrElse, a non-Nothing value always passes. A Nothing value
                ' reaches the nullable comparison, which yields no True result, so the check is
                ' skipped when no sales unit was chosen.
                If Not Controlador_Produtos.Detalhe_Unidade_Venda.Valor_Salvar Is Nothing OrElse Controlador_Produtos.Detalhe_Unidade_Venda.Valor_Salvar <> 0 Then
                    ' Counts FCI-accepted units whose Nome equals the chosen key exactly as
                    ' compared by the = operator; the message below tells the user that case must
                    ' match.
                    Dim Itens As Integer = (From c In Enumerador.Listas.Geral.Lista_Unidade_Vendas_FCI
                                            Where c.Nome = Controlador_Produtos.Detalhe_Unidade_Venda.Valor_Chave).Count

                    ' This is only a warning: Ocorreu_Erro is not set, so the save continues after
                    ' the user clicks OK.
                    If Itens = 0 Then
                        Dialogo_Modal.Mostrar(
                            "Atenção",
                            "A unidade de venda selecionada não está na lista das unidades aceitas para Ficha de Conteúdo Importado (FCI)." & vbCrLf & "O validador diferencia maiúsculas e minúsculas e para ser válido deve ser escrito exatamente da forma que está na ajuda, ao lado do campo Unidade." & vbCrLf & "Por favor, verifique a unidade utilizada",
                            B_Gravar, Nothing, Nothing, False, "OK")
                    End If
                End If
            End If

            ' Only existing records can have an original decimal count to compare against, so new
            ' records (Ordem 0) skip this check.
            If _Controlador_Produtos.Linha.Ordem > 0 Then
                Dim Ind_Modificado As DbEntityEntry(Of Prod_Serv) = (From C In _Controlador_Produtos.Contexto_Linha.ChangeTracker.Entries(Of Prod_Serv)() Where C.State = EntityState.Modified).FirstOrDefault
                If Not Ind_Modificado Is Nothing Then
                    ' OriginalValues holds the value loaded from the database, returned as Object,
                    ' so it is converted with CInt before comparing.
                    Dim Qtde_Casas_Decimais_Preco_Original As Object = Ind_Modificado.OriginalValues("Preco_Fracionado_Casas_Decimais")
                    ' Example: loaded with 3 price decimals and now set to 2, 2 < 3 asks for
                    ' confirmation; raising the value to 4 asks nothing.
                    If _Controlador_Produtos.Linha.Preco_Fracionado_Casas_Decimais < CInt(Qtde_Casas_Decimais_Preco_Original) Then
                        Dim Resposta As String = Dialogo_Modal.Mostrar(
                            "Atenção",
                            "Reduzir a quantidade de casas decimais resulta em arredondamento do preço. Deseja continuar?",
                            B_Gravar, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não")
                        ' Only an explicit "Não" (also the default button) cancels the save. Any
                        ' other answer lets the save proceed.
                        If Resposta = "Não" Then
                            e.Ocorreu_Erro = True
                            Exit Sub
                        End If
                    End If
                End If
            End If

            ' Sugerir ao usuário não ter produtos de Fabricação Normal com Controle de Estoque habilitado
            If Controlador_Produtos.Ind_Fab_Normal = True Then
                If _Controlador_Produtos.Linha.Ind_Produto_Composto = True Then
                    If _Controlador_Produtos.Linha.Controla_Estoque = True Then
                        Dim Dialogo_Composto As Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "É recomendado que um produto de Fabricação Normal não tenha a opção Controle Estoque habilitada", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, ,
                                                                  _UC_Cadastrais.Nome)
                    End If
                End If
            End If

            ' ******** Linha ********
            _Controlador_Produtos.Gravar_Linha()

            ' ****************************************" Coloca na Lista de Recentes "*************************************************
            If Not ind_Novo Then            ' Não está fazendo validação para a nova listagem abaixo
                ' For existing records the recents entry is refreshed after saving, so a renamed
                ' product shows its new name in the parent screen's recents list.
                If Not Tela_Pai Is Nothing Then
                    Dim Registro As IEnumerable(Of Ultimos_Acessos) = From c As Ultimos_Acessos In Tela_Pai.Controlador_Recentes.Lista
                                                                      Where c.Numero_Transacao = _Controlador_Produtos.Linha.Ordem
                    If Registro.Count > 0 Then
                        Registro.First.Codigo_String = _Controlador_Produtos.Linha.Nome
                        Tela_Pai.Controlador_Recentes.Grava_Acesso(_Controlador_Produtos.Linha.Ordem, _Controlador_Produtos.Linha.Nome)
                    End If
                End If
            End If
            ' **********************************" Coloca na Lista de Recentes "*************************************************

            _UC_Cadastrais.Codigo.IsEnabled = False
            ' Mensagem de Aviso para o Nome
            Dim Dialogo_Comp As Dialogo = Nothing
            ' A non-empty warning on the Nome field is shown after saving. The dialog's
            ' Dialogo_Concluido is wired to RaiseProductSaved, so the saved notification is tied
            ' to the user closing that dialog.
            If Not _UC_Cadastrais.Nome.Mensagem_Atencao = String.Empty Then
                Dialogo_Comp = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", _UC_Cadastrais.Nome.Mensagem_Atencao, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, ,
                                                                  _UC_Cadastrais.Nome)
                AddHandler Dialogo_Comp.Dialogo_Concluido, AddressOf RaiseProductSaved
            End If

            Ajusta_Menu_Slider()

            ' Verifica se o usuário entrou direto na ficha ou através da Tela_Busca, avisando quem o chamou que o usuário terminou a edição na ficha e sua aprovação ou negação
            If Dialogo_Comp Is Nothing AndAlso Abriu_Sem_Tela_Busca = True Then
                ' Gravou_Prod is raised here only when no name warning dialog was created and the
                ' screen was opened without Tela_Busca; otherwise this method does not raise it.
                RaiseEvent Gravou_Prod(_Controlador_Produtos.Linha)
            End If

            ' Either condition is enough: the first slider item selected or the Cadastrais tab
            ' selected refreshes the registration-date post-it and the stock post-it.
            If Slider_Menu.SelectedIndex = 0 Or Aba_Cadastrais.IsSelected = True Then
                Coloca_PostIt_Dt_Cadastro()

                ' Apresentando PostIt no slider para adicionar o estoque, Caso não seja tipo 'Modelo'
                If _Controlador_Produtos.Linha.Tipo <> Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Modelo_Edicao) Then
                    ' Products whose Tipo is not the Modelo_Edicao code get the post-it inviting
                    ' the user to add stock; Modelo_Edicao products have it removed instead.
                    Coloca_PostIt_Estoque()
                Else
                    Retira_PostIt_Estoque()
                End If
            End If

            ' Started only on the successful path, after the record has been saved and the UI
            ' refreshed.
            DChecker.Start()

            ' Log
            If Ambiente.Filial_Atual.Instancia.Gravar_Log Then
                ' New records get a single "Gravou" line. Alterations get an "Alterou" line plus
                ' one line per flagged field, and those flags are only set when detailed logging
                ' is on.
                If ind_Novo Then
                    Grava_Log("Gravou um novo registro - Código " & _Controlador_Produtos.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Tela_Adiciona_Alterou)
                Else
                    Grava_Log("Alterou um registro - Código " & _Controlador_Produtos.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Tela_Altera_Sem_Exc)
                    If Ind_Alterou_Estoque = True Then
                        ' IIf returns Object, so the chosen "Sim"/"Não" is concatenated as text;
                        ' each line records the value after saving together with the product code.
                        Grava_Log("Alterou Situação 'Controlar estoque desse produto' Valor: " & IIf(_Controlador_Produtos.Linha.Controla_Estoque, "Sim", "Não") & " - Código " & Controlador_Produtos.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Tela_acao_Altera_Atributos)
                    End If
                    If Ind_Alterou_Qtde_Fracionada_Casas_Decimais = True Then
                        Grava_Log("Alterou Situação 'Aceita quantidade fracionada' Valor: " & _Controlador_Produtos.Linha.Qtde_Fracionada_Casas_Decimais.ToString & " - Código " & Controlador_Produtos.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Tela_acao_Altera_Atributos)
                    End If
                    If Ind_Alterou_Preco_Fracionado_Casas_Decimais = True Then
                        Grava_Log("Alterou Situação 'Preço (Quantidade de casas decimais)' Valor: " & _Controlador_Produtos.Linha.Preco_Fracionado_Casas_Decimais & " - Código " & Controlador_Produtos.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Tela_acao_Altera_Atributos)
                    End If
                    If Ind_Alterou_Nao_Incluir_Tabela = True Then
                        Grava_Log("Alterou Situação 'Nào incluir nas listas de preço' Valor: " & IIf(_Controlador_Produtos.Linha.Nao_Incluir_Tabela, "Sim", "Não") & " - Código " & Controlador_Produtos.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Tela_acao_Altera_Atributos)
                    End If
                    If Ind_Alterou_Uso_Interno = True Then
                        Grava_Log("Alterou Situação 'Exclusivo para uso interno' Valor: " & IIf(_Controlador_Produtos.Linha.Uso_Interno, "Sim", "Não") & " - Código " & Controlador_Produtos.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Tela_acao_Altera_Atributos)
                    End If
                    If Ind_Alterou_Inativo = True Then
                        Grava_Log("Alterou Situação 'Inativo' Valor: " & IIf(_Controlador_Produtos.Linha.Inativo, "Sim", "Não") & " - Código " & Controlador_Produtos.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Tela_acao_Altera_Atributos)
                    End If
                    If Ind_Alterou_Vendido_Por_Peso = True Then
                        Grava_Log("Alterou Situação 'Vendido por peso (Fiscal)' Valor: " & IIf(_Controlador_Produtos.Linha.Vendido_Por_Peso, "Sim", "Não") & " - Código " & Controlador_Produtos.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Tela_acao_Altera_Atributos)
                    End If
                    If Ind_Alterou_Nao_Imprimir_Etiqueta = True Then
                        Grava_Log("Alterou Situação 'Não imprimir etiqueta' Valor: " & IIf(_Controlador_Produtos.Linha.Nao_Imprimir_Etiqueta, "Sim", "Não") & " - Código " & Controlador_Produtos.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Tela_acao_Altera_Atributos)
                    End If
                    If Ind_Alterou_Permite_Complemento = True Then
                        Grava_Log("Alterou Situação 'Permite complemento do nome' Valor: " & IIf(_Controlador_Produtos.Linha.Permite_Complemento, "Sim", "Não") & " - Código " & Controlador_Produtos.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Tela_acao_Altera_Atributos)
                    End If
                    If Ind_Alterou_Bloqueado_Venda = True Then
                        Grava_Log("Alterou Situação 'Bloqueado para venda' Valor: " & IIf(_Controlador_Produtos.Linha.Bloqueado_Venda, "Sim", "Não") & " - Código " & Controlador_Produtos.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Tela_acao_Altera_Atributos)
                    End If
                    If Ind_Alterou_Bloqueado_Movimento = True Then
                        Grava_Log("Alterou Situação 'Bloqueado para qualquer movimento' Valor: " & IIf(_Controlador_Produtos.Linha.Bloqueado_Movimento, "Sim", "Não") & " - Código " & Controlador_Produtos.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Tela_acao_Altera_Atributos)
                    End If
                    If Ind_Alterou_Permite_Fracionamento = True Then
                        Grava_Log("Alterou 'Permite Fracionamento' Valor: " & IIf(_Controlador_Produtos.Linha.Fracionar_Permitido, "Sim", "Não") & " - Código " & Controlador_Produtos.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Tela_acao_Altera_Atributos)
                    End If
                    If Ind_Alterou_Preco_Faixa = True Then
                        Grava_Log("Alterou 'Utilizar preço por faixa de quantidade' Valor: " & IIf(_Controlador_Produtos.Linha.Preco_Faixa_Qtde, "Sim", "Não") & " - Código " & Controlador_Produtos.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Tela_acao_Altera_Atributos)
                    End If
                    If Ind_Alterou_Estoque_Minimo = True Then
                        ' Unlike the attribute lines above, the stock minimum/ideal change is
                        ' logged under Tela_Adiciona_Alterou and carries no value, only the
                        ' product code.
                        Grava_Log("Alterou Estoque Mínimo / Ideal - Código " & Controlador_Produtos.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Tela_Adiciona_Alterou)
                    End If
                End If

            End If


            If ind_Novo = True Then
                ' This module-level log is written whatever the Gravar_Log setting; both branches
                ' pass Adicionou_Modo_Tabela and differ only in the "Gravou"/"Alterou" text.
                S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Cadastros, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_ProdServ, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Adicionou_Modo_Tabela, "Gravou o registro " & Controlador_Produtos.Linha.Codigo)
            Else
                S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Cadastros, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_ProdServ, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Adicionou_Modo_Tabela, "Alterou o registro " & Controlador_Produtos.Linha.Codigo)
            End If

            ' Leaves on success so the closing error dialog is not shown.
            Exit Sub

        Catch ex As Campo_Obrigatorio_Branco
            ' A blank required field: the exception's Nome_Campo picks the control that gets the
            ' error text and becomes the dialog anchor. Tax fields also enable the Impostos tab so
            ' the highlighted control can be reached.
            e.Ocorreu_Erro = True
            Msg_Ocorrencia = ex.Message
            ' Names not listed here keep the defaults (B_Novo anchor, Cadastrais sub-screen), but
            ' the exception message is still shown.
            Select Case ex.Nome_Campo
                Case "Codigo"
                    _UC_Cadastrais.Codigo.Mensagem_Erro = ex.Message
                    Ctrl_Bar = _UC_Cadastrais.Codigo
                Case "Nome"
                    _UC_Cadastrais.Nome.Mensagem_Erro = ex.Message
                    Ctrl_Bar = _UC_Cadastrais.Nome
                Case "Tipo"
                    _UC_Cadastrais.Tipo.Mensagem_Erro = ex.Message
                    Ctrl_Bar = _UC_Cadastrais.Tipo
                Case "Moeda"
                    _UC_Cadastrais.Moeda.Mensagem_Erro = ex.Message
                    Ctrl_Bar = _UC_Cadastrais.Moeda
                Case "Classe"
                    _UC_Cadastrais.Classe.Mensagem_Erro = ex.Message
                    Ctrl_Bar = _UC_Cadastrais.Classe
                Case "Subclasse"
                    _UC_Cadastrais.Subclasse.Mensagem_Erro = ex.Message
                    Ctrl_Bar = _UC_Cadastrais.Subclasse
                Case "Unidade Venda"
                    _UC_Cadastrais.Unidade_Venda.Mensagem_Erro = ex.Message
                    Ctrl_Bar = _UC_Cadastrais.Unidade_Venda
                Case "Classe de Impostos de Saída"
                    UC_Ativo = _UC_Impostos
                    Aba_Impostos.IsEnabled = True
                    _UC_Impostos.Busca_Classe_Imposto_Saida.Mensagem_Erro = ex.Message
                    Ctrl_Bar = _UC_Impostos.Busca_Classe_Imposto_Saida
                Case "Classe de Impostos de Entrada"
                    UC_Ativo = _UC_Impostos
                    Aba_Impostos.IsEnabled = True
                    _UC_Impostos.Busca_Classe_Imposto_Entrada.Mensagem_Erro = ex.Message
                    Ctrl_Bar = _UC_Impostos.Busca_Classe_Imposto_Entrada
                Case "NCM"
                    UC_Ativo = _UC_Impostos
                    Aba_Impostos.IsEnabled = True
                    Ctrl_Bar = _UC_Impostos.NCM
                    _UC_Impostos.NCM.Mensagem_Erro = ex.Message
                Case "NBS"
                    UC_Ativo = _UC_Impostos
                    Aba_Impostos.IsEnabled = True
                    Ctrl_Bar = _UC_Impostos.NBS
                    _UC_Impostos.NBS.Mensagem_Erro = ex.Message
                Case "Fracionado"
                    UC_Ativo = _UC_Fracionamento
                    Aba_Fracionamento.IsEnabled = True
                    ' The fractional case sets no Mensagem_Erro and anchors on the add button,
                    ' since the requirement is a list entry rather than a field value.
                    Ctrl_Bar = _UC_Fracionamento.Button_Adiciona_Fracionado
                Case "Código ANP"
                    UC_Ativo = _UC_Info_Fiscal
                    _UC_Info_Fiscal.Codigo_ANP.Mensagem_Erro = ex.Message
                    Ctrl_Bar = _UC_Info_Fiscal.Codigo_ANP
            End Select

        Catch ex As Campo_Incorreto
            ' An invalid field value. Some cases replace the exception message with a fixed
            ' explanation (Edicao, Nao_Fracionado, Nao_Permitido_Fracionado, Controla_Estoque);
            ' the rest show ex.Message.
            e.Ocorreu_Erro = True
            Msg_Ocorrencia = ex.Message
            Select Case ex.Nome_Campo
                Case "Código"
                    _UC_Cadastrais.Codigo.Mensagem_Erro = ex.Message
                    Msg_Ocorrencia = ex.Message
                    Ctrl_Bar = _UC_Cadastrais.Codigo
                    UC_Ativo = _UC_Cadastrais
                Case "Edicao"
                    ' Edição-type products require a 13-digit code; this message takes the place
                    ' of the exception text in the closing dialog.
                    Msg_Ocorrencia = "Produtos do Tipo 'Edição' precisam ser cadastrados com 13 dígitos no código."
                    Ctrl_Bar = _UC_Cadastrais.Codigo
                Case "Nao_Fracionado"
                    Msg_Ocorrencia = "Produtos com número de série não podem aceitar fracionamento."
                    UC_Ativo = _UC_Fracionamento
                    Ctrl_Bar = _UC_Fracionamento.Fracionar_Permitido
                Case "Nao_Permitido_Fracionado"
                    Msg_Ocorrencia = "Produtos com número de série não podem aceitar quantidades fracionadas."
                    Ctrl_Bar = _UC_Cadastrais.Fracionar_Permitido
                Case "Código ANP"
                    UC_Ativo = _UC_Info_Fiscal
                    _UC_Info_Fiscal.Codigo_ANP.Mensagem_Erro = ex.Message
                    Ctrl_Bar = _UC_Info_Fiscal.Codigo_ANP
                Case "Código Barras (EAN)"
                    UC_Ativo = _UC_Adicionais
                    _UC_Adicionais.Cod_Fornec6.Mensagem_Erro = ex.Message
                    Ctrl_Bar = _UC_Adicionais.Cod_Fornec6
                ' Price-band bounds "Até 1" to "Até 6" and "De 1" to "De 6" each map to their own
                ' quantity box; the band panel is enabled so the highlighted box can be edited.
                Case "Até 1"
                    Ctrl_Bar = _UC_Precos_Faixa.Qtde_Ate1
                    _UC_Precos_Faixa.Qtde_Ate1.Mensagem_Erro = ex.Message
                    _UC_Precos_Faixa.IsEnabled = True
                    UC_Ativo = _UC_Precos_Faixa
                Case "Até 2"
                    Ctrl_Bar = _UC_Precos_Faixa.Qtde_Ate2
                    _UC_Precos_Faixa.Qtde_Ate2.Mensagem_Erro = ex.Message
                    _UC_Precos_Faixa.IsEnabled = True
                    UC_Ativo = _UC_Precos_Faixa
                Case "Até 3"
                    Ctrl_Bar = _UC_Precos_Faixa.Qtde_Ate3
                    _UC_Precos_Faixa.Qtde_Ate3.Mensagem_Erro = ex.Message
                    _UC_Precos_Faixa.IsEnabled = True
                    UC_Ativo = _UC_Precos_Faixa
                Case "Até 4"
                    Ctrl_Bar = _UC_Precos_Faixa.Qtde_Ate4
                    _UC_Precos_Faixa.Qtde_Ate4.Mensagem_Erro = ex.Message
                    _UC_Precos_Faixa.IsEnabled = True
                    UC_Ativo = _UC_Precos_Faixa
                Case "Até 5"
                    Ctrl_Bar = _UC_Precos_Faixa.Qtde_Ate5
                    _UC_Precos_Faixa.Qtde_Ate5.Mensagem_Erro = ex.Message
                    _UC_Precos_Faixa.IsEnabled = True
                    UC_Ativo = _UC_Precos_Faixa
                Case "Até 6"
                    Ctrl_Bar = _UC_Precos_Faixa.Qtde_Ate6
                    _UC_Precos_Faixa.Qtde_Ate6.Mensagem_Erro = ex.Message
                    _UC_Precos_Faixa.IsEnabled = True
                    UC_Ativo = _UC_Precos_Faixa
                Case "De 1"
                    Ctrl_Bar = _UC_Precos_Faixa.Qtde_De1
                    _UC_Precos_Faixa.Qtde_De1.Mensagem_Erro = ex.Message
                    _UC_Precos_Faixa.IsEnabled = True
                    UC_Ativo = _UC_Precos_Faixa
                Case "De 2"
                    Ctrl_Bar = _UC_Precos_Faixa.Qtde_De2
                    _UC_Precos_Faixa.Qtde_De2.Mensagem_Erro = ex.Message
                    _UC_Precos_Faixa.IsEnabled = True
                    UC_Ativo = _UC_Precos_Faixa
                Case "De 3"
                    Ctrl_Bar = _UC_Precos_Faixa.Qtde_De3
                    _UC_Precos_Faixa.Qtde_De3.Mensagem_Erro = ex.Message
                    _UC_Precos_Faixa.IsEnabled = True
                    UC_Ativo = _UC_Precos_Faixa
                Case "De 4"
                    Ctrl_Bar = _UC_Precos_Faixa.Qtde_De4
                    _UC_Precos_Faixa.Qtde_De4.Mensagem_Erro = ex.Message
                    _UC_Precos_Faixa.IsEnabled = True
                    UC_Ativo = _UC_Precos_Faixa
                Case "De 5"
                    Ctrl_Bar = _UC_Precos_Faixa.Qtde_De5
                    _UC_Precos_Faixa.Qtde_De5.Mensagem_Erro = ex.Message
                    _UC_Precos_Faixa.IsEnabled = True
                    UC_Ativo = _UC_Precos_Faixa
                Case "De 6"
                    Ctrl_Bar = _UC_Precos_Faixa.Qtde_De6
                    _UC_Precos_Faixa.Qtde_De6.Mensagem_Erro = ex.Message
                    _UC_Precos_Faixa.IsEnabled = True
                    UC_Ativo = _UC_Precos_Faixa
                Case "Unidade Venda"
                    Ctrl_Bar = _UC_Cadastrais.Unidade_Venda
                    _UC_Cadastrais.Unidade_Venda.Mensagem_Erro = ex.Message
                    UC_Ativo = _UC_Cadastrais
                ' The detailed-text cases only move the anchor to the Industria controls and set
                ' no field error text.
                Case "Ind_Nota_Texto_Detalhado"
                    Ctrl_Bar = _UC_Industria.Nota_Texto_Detalhado
                    UC_Ativo = _UC_Industria
                Case "Ind_Ticket_Texto_Detalhado"
                    Ctrl_Bar = _UC_Industria.Ticket_Texto_Detalhado
                    UC_Ativo = _UC_Industria
                Case "Controla_Estoque"
                    ' A product without stock control that already has movements cannot be
                    ' switched to control stock; the fixed message explains this instead of
                    ' ex.Message.
                    Msg_Ocorrencia = "Um produto que não controla estoque e que já movimentou produtos não pode ser alterado para controlar estoque."
                    Ctrl_Bar = _UC_Cadastrais.Contola_Estoque
                    UC_Ativo = _UC_Cadastrais
            End Select

        Catch ex As Chave_Duplicada
            ' A duplicate key is always blamed on the code field, using the exception's general
            ' code sentence both in the dialog and on the field.
            e.Ocorreu_Erro = True
            UC_Ativo = _UC_Cadastrais
            Ctrl_Bar = _UC_Cadastrais.Codigo
            Msg_Ocorrencia = ex.Frase_Geral_Codigo
            _UC_Cadastrais.Codigo.Mensagem_Erro = ex.Frase_Geral_Codigo

        Catch ex As System.Exception
            ' Any other failure only shows its message. This is the only branch that hides the
            ' saved indicator and re-enables B_Gravar, so the user can retry.
            Msg_Ocorrencia = ex.Message
            e.Ocorreu_Erro = True
            B_Gravar.Ocultar_Gravado()
            B_Gravar.IsEnabled = True
        End Try

        ' Reached only after one of the catch branches, because the success path and the early
        ' exits all leave the method first; the dialog shows Msg_Ocorrencia anchored to Ctrl_Bar.
        Dim Dialogo As Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", Msg_Ocorrencia, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, , Ctrl_Bar)
    End Sub

#End Region

End Class
