' A WPF user control that edits which entry and exit operations an employee record allows, working
' through its parent screen Tela_Pai. Checking Operacoes_Permitidas fades the operations grid in,
' and unchecking fades it out and hands Terminou_Esconder to the animation helper to collapse it.
' The add buttons open a search screen filtered to "E" or "S" operations, and that screen's
' Selecionou_Entidade event feeds Buscou_Op_Entrada or Buscou_Op_Saida, which call the matching
' controller's Adiciona_Operacao once per row. The remove buttons copy the selected rows, ask for
' confirmation, and in the dialog's completion handler call Remove_Operacao per row, then write
' logs and show messages. Throughout, a controller call returning "" means success and any other
' string is a message for the user.
#Region "Imports"
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.S9DbContext
Imports S9_Classe_Dados.Util.Log
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Recursos
Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
#End Region

Public Class UC_Funcionarios_Operacoes
    ''' <summary>
    ''' Backing field for Tela_Pai; every add and remove handler reads Tela_Raiz, Tela_Em_Si,
    ''' Controlador, DChecker or Grava_Log from it, so it must be set before those buttons are used
    ''' or they throw NullReferenceException.
    ''' </summary>
    Private _Tela_Pai As Tela_Funcionarios
#Region "Propriedades"
    Public Property Tela_Pai As Tela_Funcionarios
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_Funcionarios)
            _Tela_Pai = value
        End Set
    End Property
#End Region
#Region "Rotinas"
    ''' <summary>
    ''' Visibility is set to Visible before the fade starts because a collapsed element is not
    ''' rendered, so an opacity animation from 0 to 1 over 150 would not be seen.
    ''' </summary>
    Private Sub Operacoes_Permitidas_Checked(sender As Object, e As RoutedEventArgs) Handles Operacoes_Permitidas.Checked
        Grid_Operacoes.Visibility = Windows.Visibility.Visible
        JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Grid_Operacoes, 0, 1, 150)
    End Sub
    ''' <summary>
    ''' Public so it can be passed by AddressOf to Animar_Opacidade from the Unchecked handler; the
    ''' collapse is left to that call instead of being done directly in the handler.
    ''' </summary>
    Public Sub Terminou_Esconder()
        Grid_Operacoes.Visibility = Windows.Visibility.Collapsed
    End Sub
    Private Sub Operacoes_Permitidas_Unchecked(sender As Object, e As RoutedEventArgs) Handles Operacoes_Permitidas.Unchecked
        ' Fades from 1 to 0 and leaves Visibility as Visible here; the grid is collapsed only
        ' through Terminou_Esconder.
        JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Grid_Operacoes, 1, 0, 150, , AddressOf Terminou_Esconder)
    End Sub

    Private Sub B_Adicionar_Saida_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Saida.Click
        ' The search receives two predicates: the first keeps exit ("S") operations with positive
        ' Codigo and Ordem, the second also drops any Tipo found in
        ' Ambiente.Movimento.Operacoes_Internas_Tipos.
        Dim Tela_Busca As New Tela_Busca_Basicos(Of Operacoes, Operacoes)(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si,
                                                                          "Operações de Saída - Busca", B_Adicionar_Saida, , "",
                                                                          Function(Operacao) Operacao.Entrada_Saida = "S" AndAlso
                                                                                             Operacao.Codigo > 0 AndAlso
                                                                                             Operacao.Ordem > 0,
                                                                          Function(Operacao) Operacao.Entrada_Saida = "S" AndAlso
                                                                                             Operacao.Codigo > 0 AndAlso
                                                                                             Operacao.Ordem > 0 And
                                                                                             Not Ambiente.Movimento.Operacoes_Internas_Tipos.Contains(Operacao.Tipo), , "", , ,
                                                                          New Thickness(230, 30, 230, 30),
                                                                          B_Adicionar_Saida, , , , , , , , , , , , Modelo_Base.Ficha_Funcionario)
        _Tela_Pai.DChecker.Forcar_Carregar(True)
        ' The handler is attached to this search instance only, so each click wires a new search
        ' screen to Buscou_Op_Saida.
        AddHandler Tela_Busca.Selecionou_Entidade, AddressOf Buscou_Op_Saida
    End Sub

    ''' <summary>
    ''' Adds each selected operation to the exit controller and gathers the messages it returns.
    ''' Example: three rows where the second returns "X" and the third "Y" give Texto_Erro = "X"
    ''' &amp; vbNewLine &amp; "Y", shown once in an "Atenção" dialog; the first row was still passed
    ''' to Adiciona_Operacao, but the early exit skips the detailed log for it.
    ''' </summary>
    Sub Buscou_Op_Saida(Entidades_Selecionadas As List(Of Operacoes))
        Dim Resultado = ""
        Dim Texto_Erro As String = ""
        ' Focus goes back to the add button before the empty check, so it also returns there when
        ' nothing was chosen.
        B_Adicionar_Saida.Focus()
        ' An empty selection adds nothing and shows no dialog.
        If Entidades_Selecionadas.Count = 0 Then Exit Sub
        For A = 0 To Entidades_Selecionadas.Count - 1
            'A o add lista retorna mensagem com o problema 
            Resultado = _Tela_Pai.Controlador.Controlador_Op_Saidas.Adiciona_Operacao(Entidades_Selecionadas(A).Codigo,
                                                                                      Entidades_Selecionadas(A).Nome,
                                                                                      Entidades_Selecionadas(A).Ordem)
            ' Resultado keeps only the latest row's message, while Texto_Erro collects all of
            ' them, with a newline inserted only between messages.
            If Resultado <> "" Then Texto_Erro &= If(Texto_Erro.Length > 0, vbNewLine, "") & Resultado
        Next
        'Mostra erro
        If Texto_Erro <> "" Then
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", Texto_Erro, , ,
                 False, , Tamanhos_Dialogo_Modal.Pequeno_300x255, , B_Adicionar_Saida)
            ' Leaving here means the detailed log below runs only when every Adiciona_Operacao
            ' call returned "".
            Exit Sub
        End If
        'Log mais detalhado
        Try
            If Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado = True Then
                'Aqui a operação foi realizada
                Dim Log_Info As String
                ' Reaching this point means Texto_Erro stayed empty, so every call, including the
                ' last one stored in Resultado, returned "".
                If Resultado = "" Then
                    For A = 0 To Entidades_Selecionadas.Count - 1
                        ' For Codigo 12 and Nome "Venda" this builds " - Código: 12, Nome: Venda",
                        ' giving one log entry per added operation.
                        Log_Info = " - Código: " & Entidades_Selecionadas(A).Codigo & ", Nome: " & Entidades_Selecionadas(A).Nome
                        _Tela_Pai.Grava_Log("Adicionou Operações de Saída." & Log_Info, Tipo_Log.Adicionou_Item)
                    Next
                End If
            End If
        Catch ex As Exception
            ' An exception from reading the branch setting or writing the log becomes the text of
            ' the error dialog below.
            Resultado = ex.Message
        End Try
        'Mostra mensagem de erro
        If Resultado <> "" Then
            ' Reached only through the Catch above, since Resultado was "" on entry to the Try
            ' block.
            Dim DG As New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Erro", "Houve o erro abaixo ao gravar a lista." & vbNewLine & vbNewLine & Resultado)
            Exit Sub
        End If
    End Sub

    Private Sub B_Adicionar_Entrada_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Entrada.Click
        ' Unlike the exit search, only one predicate is passed, in the second filter position; it
        ' keeps entry ("E") operations with positive Codigo and Ordem whose Tipo is not in
        ' Operacoes_Internas_Tipos.
        Dim Tela_Busca As New Tela_Busca_Basicos(Of Operacoes, Operacoes)(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si,
                                                                          "Operações de Entrada - Busca", B_Adicionar_Entrada, , "", ,
                                                                          Function(Operacao) Operacao.Entrada_Saida = "E" AndAlso
                                                                                             Operacao.Codigo > 0 AndAlso
                                                                                             Operacao.Ordem > 0 And
                                                                                             Not Ambiente.Movimento.Operacoes_Internas_Tipos.Contains(Operacao.Tipo), , "", , ,
                                                                          New Thickness(230, 30, 230, 30),
                                                                          B_Adicionar_Entrada, , , , , , , , , , , , Modelo_Base.Ficha_Funcionario)
        _Tela_Pai.DChecker.Forcar_Carregar(True)
        ' Selections from this search instance are delivered to Buscou_Op_Entrada.
        AddHandler Tela_Busca.Selecionou_Entidade, AddressOf Buscou_Op_Entrada
    End Sub

    ''' <summary>
    ''' Entry-side counterpart of Buscou_Op_Saida: same per-row Adiciona_Operacao call, message
    ''' joining, early exit on any message, and detailed logging, but against
    ''' Controlador_Op_Entradas.
    ''' </summary>
    Sub Buscou_Op_Entrada(Entidades_Selecionadas As List(Of Operacoes))
        Dim Resultado = ""
        Dim Texto_Erro As String = ""
        B_Adicionar_Entrada.Focus()
        If Entidades_Selecionadas.Count = 0 Then Exit Sub
        For A = 0 To Entidades_Selecionadas.Count - 1
            'A o add lista retorna mensagem com o problema 
            Resultado = _Tela_Pai.Controlador.Controlador_Op_Entradas.Adiciona_Operacao(Entidades_Selecionadas(A).Codigo,
                                                                                        Entidades_Selecionadas(A).Nome,
                                                                                        Entidades_Selecionadas(A).Ordem)
            ' Only the last row's message survives in Resultado; every non-empty message is
            ' appended to Texto_Erro.
            If Resultado <> "" Then Texto_Erro &= If(Texto_Erro.Length > 0, vbNewLine, "") & Resultado
        Next
        'Mostra erro
        If Texto_Erro <> "" Then
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", Texto_Erro, , ,
                 False, , Tamanhos_Dialogo_Modal.Pequeno_300x255, , B_Adicionar_Entrada)
            ' Any message stops here, so the detailed log runs only when all rows were added
            ' without one.
            Exit Sub
        End If
        'Log mais detalhado
        Try
            If Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado = True Then
                'Aqui a operação foi realizada
                Dim Log_Info As String
                If Resultado = "" Then
                    For A = 0 To Entidades_Selecionadas.Count - 1
                        Log_Info = " - Código: " & Entidades_Selecionadas(A).Codigo & ", Nome: " & Entidades_Selecionadas(A).Nome
                        ' One detailed log entry per selected operation, tagged as Adicionou_Item.
                        _Tela_Pai.Grava_Log("Adicionou Operações de Entrada." & Log_Info, Tipo_Log.Adicionou_Item)
                    Next
                End If
            End If
        Catch ex As Exception
            ' An exception while logging is shown to the user instead of being rethrown.
            Resultado = ex.Message
        End Try
        'Mostra mensagem de erro
        If Resultado <> "" Then
            Dim DG As New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Erro", "Houve o erro abaixo ao gravar a lista." & vbNewLine & vbNewLine & Resultado)
            Exit Sub
        End If
    End Sub

    Private Sub B_Apagar_Entrada_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Entrada.Click
        ' With nothing selected the user is told to pick a row and no dialog or removal follows.
        If Lista_Entradas.SelectedItems.Count = 0 Then
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos uma operação de entrada para remover.", , ,
                           False, , Tamanhos_Dialogo_Modal.Pequeno_300x255, , B_Apagar_Entrada)
            Exit Sub
        End If
        _Tela_Pai.DChecker.Forcar_Carregar(True)
        ' The selected rows are copied now, so the confirmation handler works on the rows selected
        ' at click time even if the list's selection changes while the dialog is open.
        Dim Lista_Apagar As New List(Of View_Funcionarios_Operacoes_Entrada)
        ' A typed range variable over the non-generic SelectedItems performs a cast, so any item
        ' that is not View_Funcionarios_Operacoes_Entrada throws InvalidCastException here.
        Lista_Apagar.AddRange(From A As View_Funcionarios_Operacoes_Entrada In Lista_Entradas.SelectedItems
                              Select A)
        ' Sim/Não confirmation with "Não" as the default; Lista_Apagar rides along as the dialog's
        ' additional parameter and comes back through Argumentos.Parametros_Adicionais.
        Dim _Dialogo_Deletar_Item = New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover a(s) operação(ões) selecionada(s)?",
                                                    CType({"Sim", "Não"}, String()), CType({"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, String()), False, "Não", Tamanhos_Dialogo_Modal.Pequeno_300x255, Lista_Apagar,
                                                                  B_Apagar_Entrada)

        AddHandler _Dialogo_Deletar_Item.Dialogo_Concluido, Sub(Dialogo_Msg As Dialogo, Argumentos As Dialogo_Concluido_EventArgs)
                                                                ' Only the exact text "Não" cancels; any other
                                                                ' Botao_Selecionado value goes on to the removal.
                                                                If Dialogo_Msg.Botao_Selecionado = "Não" Then Exit Sub
                                                                Dim Resultado = ""
                                                                Dim Texto_Erro As String = ""
                                                                ' The cast must match the list type passed to the
                                                                ' dialog at construction.
                                                                Dim Lista_Apagar_OPS = CType(Argumentos.Parametros_Adicionais, List(Of View_Funcionarios_Operacoes_Entrada))
                                                                Dim Removidos As New List(Of View_Funcionarios_Operacoes_Entrada)
                                                                For A = 0 To Lista_Apagar_OPS.Count - 1
                                                                    ' Each row is removed by Codigo_Operacao and
                                                                    ' Nome_Operacao; a non-empty return marks that row
                                                                    ' as not removed.
                                                                    Resultado = _Tela_Pai.Controlador.Controlador_Op_Entradas.Remove_Operacao(
                                                                        Lista_Apagar_OPS(A).Codigo_Operacao, Lista_Apagar_OPS(A).Nome_Operacao)
                                                                    ' Here every message gets a trailing newline, unlike
                                                                    ' the add path, which only separates messages.
                                                                    If Resultado <> "" Then Texto_Erro &= Resultado & vbNewLine
                                                                    ' Removidos keeps just the successful rows, so the
                                                                    ' detailed log skips failures.
                                                                    If Resultado = "" Then Removidos.Add(Lista_Apagar_OPS(A))
                                                                Next
                                                                If Texto_Erro <> "" Then
                                                                    ' Failures are shown, but processing continues: the
                                                                    ' summary log and the detailed log for successful
                                                                    ' rows still run.
                                                                    Dim _Dialogo_Op = New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", Texto_Erro)
                                                                End If

                                                                Try
                                                                    ' The summary counts every selected row, failed ones
                                                                    ' included; for example, three selected with one
                                                                    ' failure still logs "Apagou 3". Resultado still
                                                                    ' holds the last row's message, so if that row
                                                                    ' failed the error dialog below also appears.
                                                                    Dim Log_Info As String = "Apagou " & CStr(Lista_Apagar_OPS.Count) & " operação(ções) de entrada do funcionário" &
                                                                                                    " Ordem:" & _Tela_Pai.Controlador.Linha.Ordem &
                                                                                                    " Código:" & _Tela_Pai.Controlador.Linha.Codigo &
                                                                                                    " Apelido:" & _Tela_Pai.Controlador.Linha.Apelido
                                                                    ' The focus check that follows runs after the
                                                                    ' removals, so Lista.Count reflects them; when no
                                                                    ' entry rows remain, focus returns to the add button
                                                                    ' instead.
                                                                    Log.Escrever(Util.Log.Enum.Modulo.Cadastros, Util.Log.Enum.Telas.Funcionarios, Util.Log.Enum.Acao_BASICO.Apagou_Item, Log_Info)
                                                                    'Apontar para Caixa de seleção superior
                                                                    If _Tela_Pai.Controlador.Controlador_Op_Entradas.Lista.Count = 0 Then Dialogo_Msg.Retorno_Foco = B_Adicionar_Entrada
                                                                    'Log mais detalhado
                                                                    If Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado = True Then
                                                                        'Aqui a operação foi realizada
                                                                        Dim Log_Detalhe As String
                                                                        ' Only the items whose removal returned an empty
                                                                        ' string get a detailed entry.
                                                                        If Removidos.Count > 0 Then
                                                                            ' Iterates Removidos, not the whole selection,
                                                                            ' writing one Removeu_Item entry per removed
                                                                            ' operation.
                                                                            For A = 0 To Removidos.Count - 1
                                                                                Log_Detalhe = " - Código: " & Removidos(A).Codigo_Operacao & ", Nome: " & Removidos(A).Nome_Operacao
                                                                                _Tela_Pai.Grava_Log("Removeu Operções de Entrada." & Log_Detalhe, Tipo_Log.Removeu_Item)
                                                                            Next
                                                                        End If
                                                                    End If
                                                                Catch ex As Exception
                                                                    ' An exception replaces any earlier removal message
                                                                    ' in Resultado.
                                                                    Resultado = ex.Message
                                                                End Try

                                                                If Resultado <> "" Then
                                                                    ' Shows either the last row's removal message or an
                                                                    ' exception message from the logging block.
                                                                    Dim DG As New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Erro", "Houve o erro abaixo ao apagar a operação." & vbNewLine & vbNewLine & Resultado)
                                                                End If

                                                            End Sub
    End Sub
    Private Sub B_Apagar_Saida_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Saida.Click
        ' Same guard as the entry side: at least one exit row must be selected.
        If Lista_Saidas.SelectedItems.Count = 0 Then
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos uma operação de saída para remover.", , ,
                           False, , Tamanhos_Dialogo_Modal.Pequeno_300x255, , B_Apagar_Saida)
            Exit Sub
        End If
        _Tela_Pai.DChecker.Forcar_Carregar(True)
        ' Snapshot of the selected exit rows; a non-View_Funcionarios_Operacoes_Saida item makes
        ' the cast in the query throw.
        Dim Lista_Apagar As New List(Of View_Funcionarios_Operacoes_Saida)
        Lista_Apagar.AddRange(From A As View_Funcionarios_Operacoes_Saida In Lista_Saidas.SelectedItems
                              Select A)
        Dim _Dialogo_Deletar_Item = New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover a(s) operação(ões) selecionada(s)?",
                                                    CType({"Sim", "Não"}, String()), CType({"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, String()), False, "Não", Tamanhos_Dialogo_Modal.Pequeno_300x255, Lista_Apagar,
                                                                  B_Apagar_Saida)

        AddHandler _Dialogo_Deletar_Item.Dialogo_Concluido, Sub(Dialogo_Msg As Dialogo, Argumentos As Dialogo_Concluido_EventArgs)
                                                                ' Anything other than the exact "Não" answer
                                                                ' continues to the removal.
                                                                If Dialogo_Msg.Botao_Selecionado = "Não" Then Exit Sub
                                                                Dim Resultado = ""
                                                                Dim Texto_Erro As String = ""
                                                                ' Must be the same list type given to the dialog at
                                                                ' construction.
                                                                Dim Lista_Apagar_OPS = CType(Argumentos.Parametros_Adicionais, List(Of View_Funcionarios_Operacoes_Saida))
                                                                Dim Removidos As New List(Of View_Funcionarios_Operacoes_Saida)
                                                                For A = 0 To Lista_Apagar_OPS.Count - 1
                                                                    ' Exit operations are removed through
                                                                    ' Controlador_Op_Saidas by code and name; "" means
                                                                    ' that row was removed.
                                                                    Resultado = _Tela_Pai.Controlador.Controlador_Op_Saidas.Remove_Operacao(
                                                                        Lista_Apagar_OPS(A).Codigo_Operacao, Lista_Apagar_OPS(A).Nome_Operacao)
                                                                    If Resultado <> "" Then Texto_Erro &= Resultado & vbNewLine
                                                                    ' Only rows with an empty result are kept for the
                                                                    ' detailed log.
                                                                    If Resultado = "" Then Removidos.Add(Lista_Apagar_OPS(A))
                                                                Next
                                                                If Texto_Erro <> "" Then
                                                                    ' The warning does not stop the handler; the logs
                                                                    ' below still run.
                                                                    Dim _Dialogo_Op = New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", Texto_Erro)
                                                                End If

                                                                Try
                                                                    ' Counts all selected rows whether or not their
                                                                    ' removal succeeded, and leaves Resultado holding
                                                                    ' the last row's result.
                                                                    Dim Log_Info As String = "Apagou " & CStr(Lista_Apagar_OPS.Count) & " operação(ções) de saída do funcionário" &
                                                                                                    " Ordem:" & _Tela_Pai.Controlador.Linha.Ordem &
                                                                                                    " Código:" & _Tela_Pai.Controlador.Linha.Codigo &
                                                                                                    " Apelido:" & _Tela_Pai.Controlador.Linha.Apelido
                                                                    ' After this write, focus returns to
                                                                    ' B_Adicionar_Saida if no exit operations remain in
                                                                    ' the controller's list.
                                                                    Log.Escrever(Util.Log.Enum.Modulo.Cadastros, Util.Log.Enum.Telas.Funcionarios, Util.Log.Enum.Acao_BASICO.Apagou_Item, Log_Info)
                                                                    'Apontar para Caixa de seleção superior
                                                                    If _Tela_Pai.Controlador.Controlador_Op_Saidas.Lista.Count = 0 Then Dialogo_Msg.Retorno_Foco = B_Adicionar_Saida
                                                                    'Log mais detalhado
                                                                    If Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado = True Then
                                                                        'Aqui a operação foi realizada
                                                                        Dim Log_Detalhe As String
                                                                        ' Only the items actually removed get a detailed
                                                                        ' entry.
                                                                        If Removidos.Count > 0 Then
                                                                            ' One detailed Removeu_Item entry per exit operation
                                                                            ' actually removed.
                                                                            For A = 0 To Removidos.Count - 1
                                                                                Log_Detalhe = " - Código: " & Removidos(A).Codigo_Operacao & ", Nome: " & Removidos(A).Nome_Operacao
                                                                                _Tela_Pai.Grava_Log("Removeu Operções de Saída." & Log_Detalhe, Tipo_Log.Removeu_Item)
                                                                            Next
                                                                        End If
                                                                    End If
                                                                Catch ex As Exception
                                                                    ' Logging exceptions are reported through the same
                                                                    ' dialog as removal messages.
                                                                    Resultado = ex.Message
                                                                End Try

                                                                If Resultado <> "" Then
                                                                    ' Shown when the last removal returned a message or
                                                                    ' the logging block threw.
                                                                    Dim DG As New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Erro", "Houve o erro abaixo ao remover a operação." & vbNewLine & vbNewLine & Resultado)
                                                                End If

                                                            End Sub
    End Sub
#End Region

End Class
