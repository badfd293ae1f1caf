' Runs the save of the customer/supplier record on this screen and turns every failure into an
' on-screen message tied to the field that caused it. The handler first applies the offline-base
' and permission gates, then snapshots old values, saves through _Controlador_Cli_For, writes the
' detailed and ordinary logs, and refreshes UI state and cached lists. Each catch block maps the
' exception's field name to a control and a host view, sets that control's message, and builds a
' Dialogo. A MenuSelectionHandler then carries that control and view to the dialog's completion.
' e.Ocorreu_Erro is the only failure signal returned to the event's raiser.
#Region "Imports"

Imports System.Windows
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Seguranca.Classe_Segurancas
Imports S9_Ambiente.Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Excecao.Excecoes.Permissao
Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados

#End Region 'Imports

Partial Public Class Tela_Cli_For
    Inherits System.Windows.Controls.UserControl
    Implements ITela_Edicao_Local

#Region "S9 - Edição Local"


#Region "Botões do Menu"

#Region "Gravar"

    ''' <summary>
    ''' Every failure path sets e.Ocorreu_Erro to True before returning. This covers the two early
    ''' Exit Sub gates and all catch blocks.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(ByVal sender As Object, ByVal e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        ' Default focus target. It stays B_Novo if a catch block matches no known field name, and
        ' also in the generic Exception catch.
        Dim ctrl_Nome_Campo_Controle As JaltaRioControls.IControle_Text_Align = B_Novo
        ' Default host view for the focus target. Only the catch blocks for tabs other than the
        ' register tab replace it.
        Dim UC_Cadastral_Pai As UserControl = _UC_Cadastrais
        ' Stays Nothing on success and on the two early exits. Only the catch blocks build it, and
        ' the handler wiring after End Try depends on that.
        Dim Tela_Msg As Dialogo = Nothing

        Try

            'verifica se é inclusão antes de gravar(isso é um controe usado somente para retirar uma validação que vai ser verificada novamente)
            Dim Eh_Novo_Cadastro = _Controlador_Cli_For.Linha.Ordem = 0

            ' Eh_Novo_Cadastro is true when Ordem is 0, meaning the row has no stored key yet. On
            ' an offline base, an existing row is refused when it carries no offline changes. For
            ' example, Ordem 57 with Alteracoes_Off_Line 0 shows the notice and stops here.
            If Banco_Dados.Base_OffLine AndAlso
                Not Eh_Novo_Cadastro AndAlso
                Controlador_Cli_For.Linha.Alteracoes_Off_Line = 0 Then
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Apenas novos cadastros de Clientes/Fornecedores serão exportados para a base online.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Tamanho_2_Botoes, Nothing, B_Novo, Nothing, "", TextAlignment.Center, False, True, False)
                e.Ocorreu_Erro = True
                Exit Sub
            End If

            'Seguranca
            If Not Consultar_Seguranca(Usuario_Atual.Instancia.Ordem, "Cli_For", If(Eh_Novo_Cadastro, Tipo_Funcao.Inclusao, Tipo_Funcao.Alteracao), B_Gravar, "", True) Then
                ' The permission check uses Inclusao for a new row and Alteracao otherwise. A
                ' refusal only flags the error; no Dialogo is built here, so the final wiring is
                ' skipped.
                e.Ocorreu_Erro = True
                Exit Sub
            End If

            ' For an existing row, the screen's recent-access entry that matches Ordem is renamed
            ' before saving, so the list shows the edited Nome.
            If Not Eh_Novo_Cadastro AndAlso Tela_Pai IsNot Nothing Then

                ' This query is lazy and is enumerated twice, once by Count and once by First.
                ' Both passes filter the recents by Codigo_Long equal to the row's Ordem.
                Dim recente_Atualizar = From nItens In Tela_Pai.Controlador_Recentes.Lista
                                        Select Ultimo_Acesso = CType(nItens, Ultimos_Acessos)
                                        Where Ultimo_Acesso.Codigo_Long = _Controlador_Cli_For.Linha.Ordem

                If recente_Atualizar.Count > 0 Then
                    recente_Atualizar.First.Codigo_String = _Controlador_Cli_For.Linha.Nome
                    ' Grava_Acesso stores the access again under the same Ordem with the new Nome,
                    ' in addition to the in-memory rename above.
                    Tela_Pai.Controlador_Recentes.Grava_Acesso(_Controlador_Cli_For.Linha.Ordem, _Controlador_Cli_For.Linha.Nome)
                End If

            End If

            'Codigo do LOG
            Dim Campo_Alterou_Mala_Direta As Boolean = False

            ' Detailed logging needs the branch setting and an already stored row (Ordem > 0).
            ' Because And does not short-circuit, both sides are evaluated.
            Dim Gravar_Log_Detalhado = Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado And _Controlador_Cli_For.Linha.Ordem > 0
            If Gravar_Log_Detalhado Then
                ' The tracker entries are scanned for a modified Sem_Mala_Direta property before
                ' Gravar_Linha runs. The flag therefore reflects the edit that is about to be
                ' saved.
                Dim Campo_Mala = (From entrada In _Controlador_Cli_For.Contexto_Linha.ChangeTracker.Entries()
                                     Where entrada.Property("Sem_Mala_Direta").IsModified).FirstOrDefault

                ' This flag can only become True when detailed logging is on. As a result, the
                ' mailing-list log entry further down depends on that setting as well.
                Campo_Alterou_Mala_Direta = Campo_Mala IsNot Nothing
            End If

            Dim Log_Detalhado As New Funcoes_Util_Dados.Log_Detalhado

            ' Old values are captured before the save so that Gravar_Log_Detalhado can compare
            ' them with the saved row afterwards. Moving this after Gravar_Linha would leave
            ' nothing to compare.
            If Gravar_Log_Detalhado Then Log_Detalhado.Registrar_Valores_Antigos(_Controlador_Cli_For.Linha, _Controlador_Cli_For.Contexto_Linha.ChangeTracker)

            'chama a rotina que grava o Cadastrais
            _Controlador_Cli_For.Gravar_Linha()

            ' After the save, eleven fields are compared. Nome_Campo_Comparar is the property read
            ' from the row, and Nome_Campo_Apresentar is the label written into the log, for
            ' example SPC shown as "Incluído no SPC".
            If Gravar_Log_Detalhado Then
                Dim comparar_campos As New List(Of S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log)

                comparar_campos.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Codigo", .Nome_Campo_Apresentar = "Código"})
                comparar_campos.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Nome", .Nome_Campo_Apresentar = "Nome"})
                comparar_campos.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "CNPJ", .Nome_Campo_Apresentar = "CNPJ"})
                comparar_campos.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "CPF", .Nome_Campo_Apresentar = "CPF"})
                comparar_campos.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Estado", .Nome_Campo_Apresentar = "Estado"})
                comparar_campos.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Cidade", .Nome_Campo_Apresentar = "Cidade"})
                comparar_campos.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Cliente_Balcao", .Nome_Campo_Apresentar = "Cliente Balcão"})
                comparar_campos.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Bloqueado", .Nome_Campo_Apresentar = "Bloqueado"})
                comparar_campos.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Inativo", .Nome_Campo_Apresentar = "Inativo"})
                comparar_campos.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "SPC", .Nome_Campo_Apresentar = "Incluído no SPC"})
                comparar_campos.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "CEP", .Nome_Campo_Apresentar = "CEP"})

                ' The detailed log is tagged with the Cli_For module and screen. Its text ends
                ' with " Registro " and the row's Codigo.
                Log_Detalhado.Gravar_Log_Detalhado(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.TelaCli_For,
                                                   Tela_Origem_Logs.Tela_Cli_For,
                                                   comparar_campos,
                                                   " Registro " & _Controlador_Cli_For.Linha.Codigo)
            End If

            Dim Dialogo_Campo_Atencao As Dialogo = Nothing

            ' A non-empty attention message on Nome gets its own dialog. RaiseGravouCliFor is
            ' hooked to that dialog's completion, so Gravou_Cli_For is raised later instead of at
            ' the check further down.
            If _UC_Cadastrais.Nome.Mensagem_Atencao <> String.Empty Then
                Dialogo_Campo_Atencao = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção",
                                                     _UC_Cadastrais.Nome.Mensagem_Atencao,
                                                    Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Tamanho_2_Botoes, Nothing,
                                                    _UC_Cadastrais.Nome, False, "", True, False)
                AddHandler Dialogo_Campo_Atencao.Dialogo_Concluido, AddressOf RaiseGravouCliFor
            End If

            'zera o verificador de analise de credito pendente
            Dim ctrl_Temporaria = Application.Current.MainWindow
            ' The main window is queried by reflection for a Verificador_Ficha property. If the
            ' window type lacks it, or its value is Nothing, the pending credit-analysis counter
            ' is simply not refreshed.
            Dim Prop_Temporaria = ctrl_Temporaria.GetType().GetProperty("Verificador_Ficha")
            If Prop_Temporaria IsNot Nothing Then
                Dim Verificador_Temp = CType(Prop_Temporaria.GetValue(ctrl_Temporaria), Classe_Verificador_Analise_Credito_Pendente)
                If Verificador_Temp IsNot Nothing Then Verificador_Temp.Atualiza_Valor()
            End If

            'Zera o Dirty Checker
            Iniciar_DirtyChecker()

            ' Once saved, the code field and the next-code menu item are disabled.
            ' Iniciar_DirtyChecker has already reset change tracking before this point.
            _UC_Cadastrais.Codigo.IsEnabled = False
            _UC_Cadastrais.MenuItem_Prox_Cod.IsEnabled = False

            ' Register-tab icons are only redrawn when that tab is the one currently selected.
            If Aba_Cadastrais.IsSelected Then
                Coloca_Icones_Cadastrais()
                Coloca_Icones_Dt_Cadastro()
            End If

            Libera_Menu()

            ' In corporate mode, a newly created natural person ("F") gets an automatic first
            ' contact when the configuration asks for it. Contacts are then reloaded, and the
            ' mailing group is initialised with the row's Ordem as read after Gravar_Linha.
            If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate Then
                If Eh_Novo_Cadastro AndAlso _Controlador_Cli_For.Linha.Fisica_Juridica = "F" _
                    AndAlso _Controlador_Cli_For.Configuracao.CRIAR_CONTATO_AUTOMATICO Then
                    _Controlador_Cli_For.Gravar_Primeiro_Contato()
                    Acha_Contatos(True)
                    _Controlador_Cli_For.Controlador_Mala.Inicializa_Grupo_Mala_Direta(_Controlador_Cli_For.Linha.Ordem)
                End If
            End If

            ' When the screen was opened without the search screen, the saved row is announced
            ' here, but only if no attention dialog exists. Otherwise the dialog's completion
            ' handler raises the event, so it is not raised twice.
            If Dialogo_Campo_Atencao Is Nothing AndAlso Abriu_Sem_Tela_Busca Then
                RaiseEvent Gravou_Cli_For(_Controlador_Cli_For.Linha)
            End If

            'Log
            Dim valor_log As String

            ' Eh_Novo_Cadastro was computed before the save, so it still tells inclusion from
            ' alteration even though the row now has a key.
            If Eh_Novo_Cadastro Then
                valor_log = "Gravou o registro " & Controlador_Cli_For.Linha.Codigo
                Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Cadastros, S9_Classe_Dados.Util.Log.Enum.Telas.Clientes, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Inclusao, valor_log)
            Else
                valor_log = "Alterou o registro " & Controlador_Cli_For.Linha.Codigo
                Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Cadastros, S9_Classe_Dados.Util.Log.Enum.Telas.Clientes, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Alteracao, valor_log)
            End If

            Dim str_Log As String
            str_Log = "Código " & _Controlador_Cli_For.Linha.Codigo

            ' A second log is written through Grava_Log. For an alteration where Sem_Mala_Direta
            ' changed, an extra mailing-list entry goes before the generic alteration entry.
            If Eh_Novo_Cadastro Then
                Grava_Log(str_Log, Tipo_Log.Inclusao)
            Else
                If Campo_Alterou_Mala_Direta Then Grava_Log("Alterou 'Não incluir este cliente na mala direta' Valor: " & IIf(_Controlador_Cli_For.Linha.Sem_Mala_Direta, "Sim", "Não") & str_Log, Tipo_Log.ALteracao_Mala_Direta_Cliente)
                Grava_Log(str_Log, Tipo_Log.Alteracao)
            End If

            ' Focus is reset only in the same mode that raises Gravou_Cli_For directly.
            If Abriu_Sem_Tela_Busca Then Setar_Foco(0, False)

            ' If the controller's list holds an item with the same Ordem, its Nome is updated to
            ' match the saved row. Every item is cast with DirectCast to Cli_For, and the Where
            ' filter runs once for the check and again for the update.
            If _Controlador_Cli_For.Linha.Ordem > 0 AndAlso
                _Controlador_Cli_For.Lista IsNot Nothing AndAlso
                _Controlador_Cli_For.Lista.Cast(Of Object)().Where(Function(lista) DirectCast(lista, Cli_For).Ordem = _Controlador_Cli_For.Linha.Ordem).Count > 0 Then

                Dim itens_atualizar = _Controlador_Cli_For.Lista.Cast(Of Object)().Where(Function(lista) DirectCast(lista, Cli_For).Ordem = _Controlador_Cli_For.Linha.Ordem)

                DirectCast(itens_atualizar(0), Cli_For).Nome = _Controlador_Cli_For.Linha.Nome
            End If

        Catch ex_campo_obrigatorio As Campo_Obrigatorio_Branco

            ' A blank required field is mapped by its Nome_Campo text to the matching control,
            ' which gets the exception message as Mensagem_Erro. A name not listed here keeps the
            ' default B_Novo target and sets no field message.
            e.Ocorreu_Erro = True

            If ex_campo_obrigatorio.Nome_Campo = "Código" Then
                ctrl_Nome_Campo_Controle = _UC_Cadastrais.Codigo
                _UC_Cadastrais.Codigo.Mensagem_Erro = ex_campo_obrigatorio.Message

            ElseIf ex_campo_obrigatorio.Nome_Campo = "Nome" Then
                ctrl_Nome_Campo_Controle = _UC_Cadastrais.Nome
                _UC_Cadastrais.Nome.Mensagem_Erro = ex_campo_obrigatorio.Message

            ElseIf ex_campo_obrigatorio.Nome_Campo = "Fantasia" Then
                ctrl_Nome_Campo_Controle = _UC_Cadastrais.Fantasia
                _UC_Cadastrais.Fantasia.Mensagem_Erro = ex_campo_obrigatorio.Message

            ElseIf ex_campo_obrigatorio.Nome_Campo = "Endereço" Then
                ctrl_Nome_Campo_Controle = _UC_Cadastrais.Endereco
                _UC_Cadastrais.Endereco.Mensagem_Erro = ex_campo_obrigatorio.Message

            ElseIf ex_campo_obrigatorio.Nome_Campo = "Número" Then
                ctrl_Nome_Campo_Controle = _UC_Cadastrais.Numero
                _UC_Cadastrais.Numero.Mensagem_Erro = ex_campo_obrigatorio.Message

            ElseIf ex_campo_obrigatorio.Nome_Campo = "Complemento" Then
                ctrl_Nome_Campo_Controle = _UC_Cadastrais.Complemento
                _UC_Cadastrais.Complemento.Mensagem_Erro = ex_campo_obrigatorio.Message

            ElseIf ex_campo_obrigatorio.Nome_Campo = "Cidade" Then
                ctrl_Nome_Campo_Controle = _UC_Cadastrais.Cidade
                _UC_Cadastrais.Cidade.Mensagem_Erro = ex_campo_obrigatorio.Message

            ElseIf ex_campo_obrigatorio.Nome_Campo = "Estado" Then
                ctrl_Nome_Campo_Controle = _UC_Cadastrais.Estado
                _UC_Cadastrais.Estado.Mensagem_Erro = ex_campo_obrigatorio.Message

            ElseIf ex_campo_obrigatorio.Nome_Campo = "CEP" Then
                ctrl_Nome_Campo_Controle = _UC_Cadastrais.CEP
                _UC_Cadastrais.CEP.Mensagem_Erro = ex_campo_obrigatorio.Message

            ElseIf ex_campo_obrigatorio.Nome_Campo = "Bairro" Then
                ctrl_Nome_Campo_Controle = _UC_Cadastrais.Bairro
                _UC_Cadastrais.Bairro.Mensagem_Erro = ex_campo_obrigatorio.Message

            ElseIf ex_campo_obrigatorio.Nome_Campo = "Tipo" Then
                ctrl_Nome_Campo_Controle = _UC_Cadastrais.Tipo
                _UC_Cadastrais.Tipo.Mensagem_Erro = ex_campo_obrigatorio.Message

            ElseIf ex_campo_obrigatorio.Nome_Campo = "Física/Jurídica" Then
                ctrl_Nome_Campo_Controle = _UC_Cadastrais.Fis_Jur
                _UC_Cadastrais.Fis_Jur.Mensagem_Erro = ex_campo_obrigatorio.Message

            ElseIf ex_campo_obrigatorio.Nome_Campo = "CNPJ" Then
                ' CNPJ and CPF are cast to JaltaRioTextBox to set Mensagem_Erro on them.
                ctrl_Nome_Campo_Controle = UC_Cadastrais.CNPJ
                DirectCast(UC_Cadastrais.CNPJ, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = ex_campo_obrigatorio.Message

            ElseIf ex_campo_obrigatorio.Nome_Campo = "CPF" Then
                ctrl_Nome_Campo_Controle = UC_Cadastrais.CPF
                DirectCast(UC_Cadastrais.CPF, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = ex_campo_obrigatorio.Message

            ElseIf ex_campo_obrigatorio.Nome_Campo = "Fax" Then
                ctrl_Nome_Campo_Controle = _UC_Cadastrais.Fax
                _UC_Cadastrais.Fax.Mensagem_Erro = ex_campo_obrigatorio.Message

            ElseIf ex_campo_obrigatorio.Nome_Campo = "Telefones" Then
                ' Both "Telefones" and the other plain fields here receive Mensagem_Erro directly,
                ' without a cast.
                ctrl_Nome_Campo_Controle = UC_Cadastrais.TelPrinc
                UC_Cadastrais.TelPrinc.Mensagem_Erro = ex_campo_obrigatorio.Message

            ElseIf ex_campo_obrigatorio.Nome_Campo = "RG" Then
                ctrl_Nome_Campo_Controle = UC_Cadastrais.RG
                UC_Cadastrais.RG.Mensagem_Erro = ex_campo_obrigatorio.Message

            ElseIf ex_campo_obrigatorio.Nome_Campo = "Inscrição Estadual" Then
                ctrl_Nome_Campo_Controle = UC_Cadastrais.Inscricao
                UC_Cadastrais.Inscricao.Mensagem_Erro = ex_campo_obrigatorio.Message

            ElseIf ex_campo_obrigatorio.Nome_Campo = "País" Then
                ctrl_Nome_Campo_Controle = UC_Cadastrais.Codigo_Pais
                UC_Cadastrais.Codigo_Pais.Mensagem_Erro = ex_campo_obrigatorio.Message

            ElseIf ex_campo_obrigatorio.Nome_Campo = "Classe" Then
                ' Classe and Filial live on the additional-data tab. That tab is enabled and
                ' becomes the host view, so the completion handler can select it before focusing
                ' the field.
                Aba_Adicionais.IsEnabled = True
                UC_Cadastral_Pai = _UC_Adicionais
                _UC_Adicionais.Busca_Classe_Cliente.Mensagem_Erro = ex_campo_obrigatorio.Message
                ctrl_Nome_Campo_Controle = _UC_Adicionais.Busca_Classe_Cliente


            ElseIf ex_campo_obrigatorio.Nome_Campo = "Filial" Then
                Aba_Adicionais.IsEnabled = True
                UC_Cadastral_Pai = _UC_Adicionais
                _UC_Adicionais.Busca_Filial.Mensagem_Erro = ex_campo_obrigatorio.Message
                ctrl_Nome_Campo_Controle = _UC_Adicionais.Busca_Filial

            ElseIf ex_campo_obrigatorio.Nome_Campo = "Endereço Entrega" Then
                ' The delivery address lives on the delivery tab, which is enabled and set as the
                ' host view in the same way.
                Aba_Entrega.IsEnabled = True
                UC_Cadastral_Pai = _UC_Entrega
                _UC_Entrega.Endereco_Entrega.Mensagem_Erro = ex_campo_obrigatorio.Message
                ctrl_Nome_Campo_Controle = _UC_Entrega.Endereco_Entrega
            End If

            ' The focus control chosen above is passed to the Dialogo. The same control is passed
            ' again to MenuSelectionHandler after End Try.
            Tela_Msg = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex_campo_obrigatorio.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Tamanho_2_Botoes, Nothing, ctrl_Nome_Campo_Controle, False, "", True, False)

        Catch ex_campo_incorreto As Campo_Incorreto

            e.Ocorreu_Erro = True

            ' An incorrect value is mapped the same way as a blank one, but with its own, smaller
            ' set of field names.
            If ex_campo_incorreto.Nome_Campo = "CNPJ" Then
                ctrl_Nome_Campo_Controle = UC_Cadastrais.CNPJ
                DirectCast(UC_Cadastrais.CNPJ, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = ex_campo_incorreto.Message

            ElseIf ex_campo_incorreto.Nome_Campo = "CPF" Then
                ctrl_Nome_Campo_Controle = UC_Cadastrais.CPF
                DirectCast(UC_Cadastrais.CPF, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = ex_campo_incorreto.Message

            ElseIf ex_campo_incorreto.Nome_Campo = "Cidade" Then
                ctrl_Nome_Campo_Controle = UC_Cadastrais.Cidade
                UC_Cadastrais.Cidade.Mensagem_Erro = ex_campo_incorreto.Message

            ElseIf ex_campo_incorreto.Nome_Campo = "Estado" Then
                ctrl_Nome_Campo_Controle = UC_Cadastrais.Estado
                UC_Cadastrais.Estado.Mensagem_Erro = ex_campo_incorreto.Message

            ElseIf ex_campo_incorreto.Nome_Campo = "Código" Then
                ' For Código, only the focus target and host view are set; no message is placed on
                ' the field.
                UC_Cadastral_Pai = _UC_Cadastrais
                ctrl_Nome_Campo_Controle = UC_Cadastrais.Codigo

            ElseIf ex_campo_incorreto.Nome_Campo = "Tipo Comissionado" Then
                UC_Cadastral_Pai = _UC_Cadastrais
                ctrl_Nome_Campo_Controle = UC_Cadastrais.Tipo
                ' Tipo Comissionado puts the text in Mensagem_Atencao rather than Mensagem_Erro,
                ' while plain Tipo below uses Mensagem_Erro.
                UC_Cadastrais.Tipo.Mensagem_Atencao = ex_campo_incorreto.Message


            ElseIf ex_campo_incorreto.Nome_Campo = "Tipo" Then
                UC_Cadastral_Pai = _UC_Cadastrais
                ctrl_Nome_Campo_Controle = _UC_Cadastrais.Tipo
                _UC_Cadastrais.Tipo.Mensagem_Erro = ex_campo_incorreto.Message

            ElseIf ex_campo_incorreto.Nome_Campo = "ID do Estrangeiro" Then
                UC_Cadastral_Pai = _UC_Cadastrais
                ctrl_Nome_Campo_Controle = _UC_Cadastrais.Doc_Estrangeiro
                _UC_Cadastrais.Doc_Estrangeiro.Mensagem_Erro = ex_campo_incorreto.Message
            ElseIf ex_campo_incorreto.Nome_Campo = "CEP" Then
                UC_Cadastral_Pai = _UC_Cadastrais
                ctrl_Nome_Campo_Controle = _UC_Cadastrais.CEP
                _UC_Cadastrais.CEP.Mensagem_Erro = ex_campo_incorreto.Message

            End If

            Tela_Msg = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex_campo_incorreto.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Tamanho_2_Botoes, Nothing, ctrl_Nome_Campo_Controle, False, "", True, False)

        Catch ex_Valor_Fora_Limites As Valor_Fora_Limites

            e.Ocorreu_Erro = True

            ' Out-of-range values are matched on .Campo, not Nome_Campo. No field message is set
            ' here; only the focus target changes. The date and discount fields belong to the
            ' outgoing-operations tab.
            If ex_Valor_Fora_Limites.Campo = "Código" Then
                ctrl_Nome_Campo_Controle = UC_Cadastrais.Codigo
            ElseIf ex_Valor_Fora_Limites.Campo = "Conta fecha dia" Then
                UC_Cadastral_Pai = _UC_Saidas
                ctrl_Nome_Campo_Controle = _UC_Saidas.Data_Fecha_ContaCaderno
            ElseIf ex_Valor_Fora_Limites.Campo = "Desconto" Then
                UC_Cadastral_Pai = _UC_Saidas
                ctrl_Nome_Campo_Controle = _UC_Saidas.Desconto_Cliente

            End If
            Tela_Msg = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex_Valor_Fora_Limites.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Tamanho_2_Botoes, Nothing, ctrl_Nome_Campo_Controle, False, "", True, False)

        Catch ex_chave_duplicada As JaltaRio_Classe_Dados.Excecoes.Chave_Duplicada
            e.Ocorreu_Erro = True

            ' A duplicate key always points at the code field and uses Frase_Geral_Codigo both on
            ' the field and in the dialog.
            ctrl_Nome_Campo_Controle = _UC_Cadastrais.Codigo
            _UC_Cadastrais.Codigo.Mensagem_Erro = ex_chave_duplicada.Frase_Geral_Codigo

            Tela_Msg = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex_chave_duplicada.Frase_Geral_Codigo, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Tamanho_2_Botoes, Nothing, ctrl_Nome_Campo_Controle, False, "", True, False)

        Catch ex_permissao As Funcionario_Acao_Nao_Permitada
            ' A refused seller or technician choice is matched on .Campo and mapped to the
            ' matching search field on the sellers tab. The error flag is set after this mapping.
            If ex_permissao.Campo = "Vendedor 1" Then
                UC_Cadastral_Pai = _UC_Vendedores
                ctrl_Nome_Campo_Controle = _UC_Vendedores.Busca_Vendedor
                _UC_Vendedores.Busca_Vendedor.Mensagem_Erro = ex_permissao.Message

            ElseIf ex_permissao.Campo = "Vendedor 2" Then
                UC_Cadastral_Pai = _UC_Vendedores
                ctrl_Nome_Campo_Controle = _UC_Vendedores.Busca_Vendedor2
                _UC_Vendedores.Busca_Vendedor2.Mensagem_Erro = ex_permissao.Message

            ElseIf ex_permissao.Campo = "Técnico 1" Then
                UC_Cadastral_Pai = _UC_Vendedores
                ctrl_Nome_Campo_Controle = _UC_Vendedores.Busca_Tecnico
                _UC_Vendedores.Busca_Tecnico.Mensagem_Erro = ex_permissao.Message

            ElseIf ex_permissao.Campo = "Técnico 2" Then
                UC_Cadastral_Pai = _UC_Vendedores
                ctrl_Nome_Campo_Controle = _UC_Vendedores.Busca_Tecnico2
                _UC_Vendedores.Busca_Tecnico2.Mensagem_Erro = ex_permissao.Message

            End If

            e.Ocorreu_Erro = True
            Tela_Msg = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex_permissao.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Tamanho_2_Botoes, Nothing, ctrl_Nome_Campo_Controle, False, "", True, False)

        Catch ex As Exception
            e.Ocorreu_Erro = True

            ' Any other exception names B_Gravar in the Dialogo. The completion handler still
            ' receives ctrl_Nome_Campo_Controle, which is B_Novo at this point, together with the
            ' register tab as host view.
            Tela_Msg = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Tamanho_2_Botoes, Nothing, B_Gravar, False, "", True, False)
        End Try

        ' Only a catch block can reach this with a Dialogo. The success path leaves Tela_Msg as
        ' Nothing, and the early Exit Sub returns skip this code entirely.
        If Tela_Msg IsNot Nothing Then
            ' The handler object holds the control and host view chosen by the catch block. It
            ' keeps them until the dialog reports completion.
            Dim Selecao As New MenuSelectionHandler With {.Screen = Me, .TargetControl = ctrl_Nome_Campo_Controle, .HostView = UC_Cadastral_Pai}
            AddHandler Tela_Msg.Dialogo_Concluido, AddressOf Selecao.OnMenuSelection
        End If

    End Sub

#End Region 'Gravar

#End Region

#End Region

    ''' <summary>
    ''' After the save error dialog closes, selects the register tab that holds the field in error and
    ''' puts the focus on that field.
    ''' </summary>
    Friend Class MenuSelectionHandler

        ''' <summary>
        ''' This field must be set before OnMenuSelection runs, because its Slider_Menu performs the
        ''' tab switch.
        ''' </summary>
        Public Screen As Tela_Cli_For
        Public TargetControl As System.Windows.Controls.Control
        Public HostView As System.Windows.Controls.UserControl

        ''' <summary>
        ''' The signature matches Dialogo_Concluido. The dialog and its arguments are ignored; only
        ''' HostView and TargetControl are passed to Seleciona_UserControl.
        ''' </summary>
        Public Sub OnMenuSelection(d As S9_Funcoes.Dialogo, args As S9_Funcoes.Dialogo_Concluido_EventArgs)
            Screen.Slider_Menu.Seleciona_UserControl(Of System.Windows.Controls.UserControl)(HostView, TargetControl)
        End Sub

    End Class

End Class
