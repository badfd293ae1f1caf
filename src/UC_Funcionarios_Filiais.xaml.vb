' Lets an employee record keep two lists of branches, permitted and restricted, by talking to the
' controllers of the parent Tela_Funcionarios screen. Each add button checks the edition limit and
' builds a mandatory branch filter, then opens a search screen. That screen's Selecionou_Entidade
' event feeds Buscou_Filial_Permitido or Buscou_Filial_Restrito, which add each chosen branch and
' then log. Each remove button copies the selected rows into a confirmation dialog held in a
' WithEvents field, and that dialog's Dialogo_Concluido handler removes them by Codigo and logs.
' Tela_Pai must be set before any handler runs, since every path reads its controllers, dialogs'
' parents and logging.
Imports System.Windows
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Log.[Enum]
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports System.Windows.Interop

''' <summary>
''' Classe criada para fazer a alteração das relacionadas a Filiais que ficavam no outro módulo
''' Cadastros, código ultimo Formulário antes de separar > 323
''' </summary>
Public Class UC_Funcionarios_Filiais



#Region "Variáveis"


    ''' <summary>
    ''' Parent screen that supplies Tela_Raiz and Tela_Em_Si for dialogs, Controlador with both
    ''' branch controllers and the current employee Linha, DChecker and Grava_Log; _Tela_Pai, used
    ''' interchangeably below, is this property's backing field.
    ''' </summary>
    Public Property Tela_Pai As Tela_Funcionarios


#Region "Variaveis Dialogo"

    ''' <summary>
    ''' WithEvents lets the Handles clauses on the Dialogo_Concluido handlers follow whichever
    ''' dialog is currently assigned, so each new confirmation replaces the previous subscription.
    ''' </summary>
    Private WithEvents _Dlg_Apagar_Permitidas As Dialogo
    Private WithEvents _Dlg_Apagar_Restritas As Dialogo

#End Region

#End Region

#Region "Rotinas Gerais"

    ''' <summary>
    ''' Animation callback: the grid is collapsed only after the fade-out ends, so it stays visible
    ''' while fading and then leaves the layout.
    ''' </summary>
    Public Sub Terminou_Esconder()
        Me.Grid_Filiais.Visibility = Visibility.Collapsed
    End Sub

#End Region

#Region "Eventos"

    Private Sub Filiais_Permitidas_Checked(sender As Object, e As RoutedEventArgs) Handles Filiais_Permitidas.Checked
        ' Must be made Visible before fading from 0 to 1, otherwise a collapsed grid would animate
        ' without ever being laid out.
        Me.Grid_Filiais.Visibility = Visibility.Visible
        JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Me.Grid_Filiais, 0, 1)
    End Sub

    Private Sub Filiais_Permitidas_Unchecked(sender As Object, e As RoutedEventArgs) Handles Filiais_Permitidas.Unchecked
        Dim Callback As JaltaRio_Funcoes.Opacidade_CallBack 'Criamos a variável do Callback
        Callback = AddressOf Terminou_Esconder 'Falamos qual é a procedure que deve ser chamada quando terminar a animação
        ' Fades from 1 to 0 with 150 passed after the end opacity; the grid stays Visible until
        ' Terminou_Esconder collapses it.
        JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Me.Grid_Filiais, 1, 0, 150, , Callback) 'Chamamos a animação e passamos pro CallBack para ele gerenciar
    End Sub


    Private Sub B_Adicionar_Permitido_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Permitido.Click


#Region "Versão Advanced Permitido Apenas 1 Filial"
        ' Without Corporate, only one branch may exist across both lists combined: if either list
        ' already has any entry the add is refused, e.g. one permitted branch also blocks adding a
        ' restricted one.
        If Not S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate Then
            If Me.Tela_Pai.Controlador.Controlador_Filiais_Restrito.Lista.Count > 0 OrElse Me.Tela_Pai.Controlador.Controlador_Filiais_Permitido.Lista.Count > 0 Then
                Dim Dlg As New Dialogo(Me.Tela_Pai.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Na versão Advanced só é permitido adicionar apenas uma Filial em ambas as opções.")
                Exit Sub
            End If
        End If
#End Region

        ' Nothing means the logged user has no released branches, so no search screen is opened.
        Dim Filtro_Obrigatorio As System.Linq.Expressions.Expression(Of Func(Of Filiais, Boolean)) = Me.Retorna_Filtro_Obrigatorio_Filial

        If Filtro_Obrigatorio Is Nothing Then
            Dim Dlg As New Dialogo(Me.Tela_Pai.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Não foi encontrado filiais de acesso permitido para o usuário logado.")
            Exit Sub
        End If

        ' The search is limited by the mandatory filter; its result arrives later through
        ' Selecionou_Entidade, which is why the handler is attached after the screen is built.
        Dim Tela_Auxiliar As New Tela_Busca_Basicos(Of Filiais, Filiais)(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si, "Filiais - Busca", Me.B_Adicionar_Permitido, ,, Filtro_Obrigatorio,,,,,, New Thickness(215, 30, 215, 30), Me.B_Adicionar_Permitido)
        Tela_Pai.DChecker.Forcar_Carregar()
        AddHandler Tela_Auxiliar.Selecionou_Entidade, AddressOf Buscou_Filial_Permitido
    End Sub

    ''' <summary>
    ''' Lookup on the single Filial field: passes the field's current text and the same filter twice
    ''' to Detalhe_Filial.Selecionar, and focus returns to Filial if the filter is unavailable.
    ''' </summary>
    Private Sub Filial_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Filial.Clicou_Lupa
        Dim Filtro_Obrigatorio As System.Linq.Expressions.Expression(Of Func(Of Filiais, Boolean)) = Me.Retorna_Filtro_Obrigatorio_Filial
        If Filtro_Obrigatorio Is Nothing Then
            Dim Dlg As New Dialogo(Me.Tela_Pai.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Não foi encontrado filiais de acesso permitido para o usuário logado.", , , , , , , Filial)
            Exit Sub
        End If

        Me._Tela_Pai.Controlador.Detalhe_Filial.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Filiais - Busca", Me.Filiais_Permitidas, , Me.Filial.Text, Filtro_Obrigatorio, Filtro_Obrigatorio, , , , , New Thickness(215, 30, 215, 30), Me.Filial)
    End Sub

    ''' <summary>
    ''' Base filter accepts any branch with Codigo &gt; 0; with the employee limitation enabled it
    ''' also requires the branch Ordem (not Codigo) to be in the released list, e.g. list {3, 7}
    ''' keeps Ordem 7 and drops Ordem 5. An empty released list returns Nothing, which every caller
    ''' treats as no accessible branch.
    ''' </summary>
    Public Function Retorna_Filtro_Obrigatorio_Filial() As System.Linq.Expressions.Expression(Of System.Func(Of Filiais, Boolean))
        Dim Filtro_Obrigatorio As System.Linq.Expressions.Expression(Of Func(Of Filiais, Boolean)) = Function(Filial) Filial.Codigo > 0
        If S9_Ambiente.Ambiente.Sistema.Habilita_Limitacao_Funcionario_LanreTor Then
            If S9_Ambiente.Ambiente.Sistema.Lista_Filiais_Liberadas_Funcionario.Count > 0 Then
                Filtro_Obrigatorio = Function(Filial) Filial.Codigo > 0 AndAlso S9_Ambiente.Ambiente.Sistema.Lista_Filiais_Liberadas_Funcionario.Contains(Filial.Ordem)
            Else
                Return Nothing
            End If
        End If
        Return Filtro_Obrigatorio
    End Function

    ''' <summary>
    ''' 22/05/2013 - Função recebe filiais para adicionar permitido
    ''' </summary>
    ''' <param name="Entidades_Selecionadas"></param>
    ''' <remarks></remarks>
    Sub Buscou_Filial_Permitido(ByVal Entidades_Selecionadas As List(Of Filiais))
        Dim Erro As String = "", Erro_Completo As String = "", Mensagem_Log As String = ""

        ' An empty selection does nothing, not even moving focus.
        If Entidades_Selecionadas.Count = 0 Then Exit Sub

        For Cont As Integer = 0 To Entidades_Selecionadas.Count - 1
            ' Adiciona_Filial returns "" on success or a message otherwise; the loop keeps going
            ' after a failure, so branches that succeeded stay added.
            Erro = Me._Tela_Pai.Controlador.Controlador_Filiais_Permitido.Adiciona_Filial(Entidades_Selecionadas(Cont).Codigo, Entidades_Selecionadas(Cont).Nome, Entidades_Selecionadas(Cont).Ordem, Me.Tela_Pai.Controlador.Linha.Ordem)
            If Erro <> "" Then
                ' Messages are joined with line breaks and the first has none before it, e.g. "A"
                ' then "B" gives "A" & vbCrLf & "B".
                Erro_Completo = Erro_Completo & If(Erro_Completo.Trim.Length > 0, vbCrLf, "") & Erro
            End If
        Next

        ' Any failure shows the combined text and skips logging entirely, including for branches
        ' that were added.
        If Erro_Completo <> "" Then
            Dim Dlg As New Dialogo(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si, "Atenção", Erro_Completo, , , False,, , , Me.B_Adicionar_Permitido)
            Exit Sub
        Else
            Me.B_Adicionar_Permitido.Focus()
        End If

        Try
            ' Erro holds only the last Adiciona_Filial result, which is "" here because
            ' Erro_Completo was empty; one detailed log entry is written per selected branch.
            If S9_Ambiente.Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado = True AndAlso Erro = "" Then
                For Cont = 0 To Entidades_Selecionadas.Count - 1
                    Mensagem_Log = " - Código: " & Entidades_Selecionadas(Cont).Codigo & ", Nome: " & Entidades_Selecionadas(Cont).Nome
                    Me.Tela_Pai.Grava_Log("Adicionou Filial Permitida." & Mensagem_Log, Funcoes_Util_Dados.Tipo_Log.Busca)
                Next
            End If
        Catch ex As Exception
            ' A logging exception is caught here and shown below; the additions already made are
            ' kept.
            Erro = ex.Message
        End Try

        If Erro <> "" Then
            Dim Dlg As New Dialogo(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si, "Erro", "Houve o erro abaixo ao gravar a lista." & vbCrLf & vbCrLf & Erro, , , False,, , , Me.B_Adicionar_Permitido)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Same flow as B_Adicionar_Permitido_Click, including the one-branch limit over both lists,
    ''' but routes the search result to Buscou_Filial_Restrito.
    ''' </summary>
    Private Sub B_Adicionar_Restrito_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Restrito.Click


#Region "Versão Advanced Permitido Apenas 1 Filial"
        If Not S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate Then
            If Me.Tela_Pai.Controlador.Controlador_Filiais_Restrito.Lista.Count > 0 OrElse Me.Tela_Pai.Controlador.Controlador_Filiais_Permitido.Lista.Count > 0 Then
                Dim Dlg As New Dialogo(Me.Tela_Pai.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Na versão Advanced só é permitido adicionar apenas uma Filial em ambas as opções.")
                Exit Sub
            End If
        End If
#End Region

        Dim Filtro_Obrigatorio As System.Linq.Expressions.Expression(Of Func(Of Filiais, Boolean)) = Me.Retorna_Filtro_Obrigatorio_Filial

        If Filtro_Obrigatorio Is Nothing Then
            Dim Dlg As New Dialogo(Me.Tela_Pai.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Não foi encontrado filiais de acesso permitido para o usuário logado.")
            Exit Sub
        End If

        Dim Tela_Auxiliar As New Tela_Busca_Basicos(Of Filiais, Filiais)(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si, "Filiais - Busca", Me.B_Adicionar_Restrito, ,, Filtro_Obrigatorio,,,,,, New Thickness(215, 30, 215, 30), Me.B_Adicionar_Restrito)
        Tela_Pai.DChecker.Forcar_Carregar()
        AddHandler Tela_Auxiliar.Selecionou_Entidade, AddressOf Buscou_Filial_Restrito
    End Sub

    ''' <summary>
    ''' 22/05/2013 - Função recebe filiais para adicionar restrito
    ''' </summary>
    ''' <param name="Entidades_Selecionadas"></param>
    ''' <remarks></remarks>
    Sub Buscou_Filial_Restrito(ByVal Entidades_Selecionadas As List(Of Filiais))
        Dim Erro As String = "", Erro_Completo As String = "", Mensagem_Log As String = ""

        If Entidades_Selecionadas.Count = 0 Then Exit Sub

        For Cont As Integer = 0 To Entidades_Selecionadas.Count - 1
            ' Same accumulate-and-continue rule as the permitted version, applied to the
            ' restricted controller.
            Erro = Me._Tela_Pai.Controlador.Controlador_Filiais_Restrito.Adiciona_Filial(Entidades_Selecionadas(Cont).Codigo, Entidades_Selecionadas(Cont).Nome, Entidades_Selecionadas(Cont).Ordem, Me.Tela_Pai.Controlador.Linha.Ordem)
            If Erro <> "" Then
                Erro_Completo = Erro_Completo & If(Erro_Completo.Trim.Length > 0, vbCrLf, "") & Erro
            End If
        Next

        If Erro_Completo <> "" Then
            Dim Dlg As New Dialogo(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si, "Atenção", Erro_Completo, , , False,, , , Me.B_Adicionar_Restrito)
            Exit Sub
        Else
            Me.B_Adicionar_Restrito.Focus()
        End If

        Try
            ' Reached only when no add failed; logs each branch as a restricted addition.
            If S9_Ambiente.Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado = True AndAlso Erro = "" Then
                For Cont = 0 To Entidades_Selecionadas.Count - 1
                    Mensagem_Log = " - Código: " & Entidades_Selecionadas(Cont).Codigo & ", Nome: " & Entidades_Selecionadas(Cont).Nome
                    Me.Tela_Pai.Grava_Log("Adicionou Filial Restritas." & Mensagem_Log, Funcoes_Util_Dados.Tipo_Log.Busca)
                Next
            End If
        Catch ex As Exception
            Erro = ex.Message
        End Try

        If Erro <> "" Then
            Dim Dlg As New Dialogo(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si, "Erro", "Houve o erro abaixo ao gravar a lista." & vbCrLf & vbCrLf & Erro, , , False,, , , Me.B_Adicionar_Restrito)
            Exit Sub
        End If
    End Sub

    Private Sub B_Apagar_Permitido_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Permitido.Click
        ' With nothing selected the user is told so and no confirmation is opened.
        If Me.Lista_Permitido.SelectedItems.Count = 0 Then
            Dim Dlg As New Dialogo(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos uma filial para remover.", , , , , , , Me.B_Apagar_Permitido)
            Exit Sub
        End If

        Me.Tela_Pai.DChecker.Forcar_Carregar()

        Dim Objeto As New List(Of S9_Classe_Dados.View_Funcionarios_Filiais_Permitido)
        ' Snapshot of the selected rows taken now, so the removal uses what was selected at click
        ' time; each item must be a View_Funcionarios_Filiais_Permitido or the cast throws.
        Objeto.AddRange((From A In Me.Lista_Permitido.SelectedItems Select CType(A, S9_Classe_Dados.View_Funcionarios_Filiais_Permitido)).Select(Function(A) A))


        ' Assigning to the WithEvents field routes the answer to
        ' _Dlg_Apagar_Permitidas_Dialogo_Concluido; Objeto is handed over here and returns as
        ' e.Parametros_Adicionais.
        Me._Dlg_Apagar_Permitidas = New Dialogo(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover a(s) filial(ais) selecionada(s) ?", New String() {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, , "Não", , Objeto, Me.B_Apagar_Permitido)


    End Sub

    Private Sub _Dlg_Apagar_Permitidas_Dialogo_Concluido(ByVal Dialogo As S9_Funcoes.Dialogo, e As S9_Funcoes.Dialogo_Concluido_EventArgs) Handles _Dlg_Apagar_Permitidas.Dialogo_Concluido
        ' Only the exact caption "Não" cancels; any other selected button proceeds with removal.
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub


        Dim Erro As String = "", Mensagem_Log As String = ""
        Dim Lista_Remocao As List(Of S9_Classe_Dados.View_Funcionarios_Filiais_Permitido) = e.Parametros_Adicionais
        For Cont As Integer = 0 To Lista_Remocao.Count - 1
            ' Removes by Codigo; the first error shows its message and stops, leaving earlier
            ' removals in place and writing no log.
            Erro = Me._Tela_Pai.Controlador.Controlador_Filiais_Permitido.Remove_Filial(Lista_Remocao(Cont).Codigo)
            If Erro <> "" Then
                Dim Dlg As New S9_Funcoes.Dialogo(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si, "Erro", Erro)
                Exit Sub
            End If
        Next

        Try
            ' One summary entry with the count and the employee's Ordem, Codigo and Apelido is
            ' written before the per-branch entries.
            Log.Escrever(Modulo.Cadastros, Telas.Funcionarios, Acao_BASICO.Remover, "Apagou " & Lista_Remocao.Count & " filial(ais) permitida(s) do funcionário Ordem:" & Me._Tela_Pai.Controlador.Linha.Ordem & " Código:" & Me._Tela_Pai.Controlador.Linha.Codigo & " Apelido:" & Me.Tela_Pai.Controlador.Linha.Apelido)
            ' Once the list is empty the remove button has nothing left to act on, so the dialog's
            ' return focus is switched to the add button.
            If Me._Tela_Pai.Controlador.Controlador_Filiais_Permitido.Lista.Count = 0 Then
                Dialogo.Retorno_Foco = Me.B_Adicionar_Permitido
            End If
            ' Erro is "" here because the removal loop exits on any error.
            If S9_Ambiente.Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado = True AndAlso Erro = "" Then
                For Cont = 0 To Lista_Remocao.Count - 1
                    Mensagem_Log = " - Código: " & Lista_Remocao(Cont).Codigo & ", Nome: " & Lista_Remocao(Cont).Nome
                    Me.Tela_Pai.Grava_Log("Removeu Filial Permitida." & Mensagem_Log, Funcoes_Util_Dados.Tipo_Log.Exclusao)
                Next
            End If
        Catch ex As Exception
            Erro = ex.Message
        End Try

        If Erro <> "" Then
            Dim Dlg As New S9_Funcoes.Dialogo(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si, "Erro", "Houve o erro abaixo ao remover a filial." & vbCrLf & vbCrLf & Erro, , , False,, , , Me.B_Apagar_Permitido)
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Mirrors B_Apagar_Permitido_Click for the restricted list, with the snapshot typed as
    ''' View_Funcionarios_Filiais_Restrito.
    ''' </summary>
    Private Sub B_Apagar_Restrito_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Restrito.Click
        Dim Objeto As New List(Of S9_Classe_Dados.View_Funcionarios_Filiais_Restrito)

        If Me.Lista_Restrito.SelectedItems.Count = 0 Then
            Dim Dlg As New Dialogo(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos uma filial para remover.", , , , , , , Me.B_Apagar_Restrito)
            Exit Sub
        End If

        Me.Tela_Pai.DChecker.Forcar_Carregar()

        Objeto.AddRange((From A In Me.Lista_Restrito.SelectedItems Select CType(A, S9_Classe_Dados.View_Funcionarios_Filiais_Restrito)).Select(Function(A) A))

        Me._Dlg_Apagar_Restritas = New Dialogo(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente a(s) filial(ais) selecionada(s) ?", New String() {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, , "Não", , Objeto, Me.B_Apagar_Restrito)
    End Sub

    Private Sub _Dlg_Apagar_Restritas_Dialogo_Concluido(ByVal Dialogo As S9_Funcoes.Dialogo, e As S9_Funcoes.Dialogo_Concluido_EventArgs) Handles _Dlg_Apagar_Restritas.Dialogo_Concluido
        ' As with the permitted list, only "Não" cancels.
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        Dim Erro As String = "", Mensagem_Log As String = ""
        Dim Lista_Remocao As List(Of S9_Classe_Dados.View_Funcionarios_Filiais_Restrito) = e.Parametros_Adicionais
        For Cont As Integer = 0 To Lista_Remocao.Count - 1
            ' The first failed removal stops the loop; restricted branches removed before it stay
            ' removed.
            Erro = Me._Tela_Pai.Controlador.Controlador_Filiais_Restrito.Remove_Filial(Lista_Remocao(Cont).Codigo)
            If Erro <> "" Then
                Dim Dlg As New S9_Funcoes.Dialogo(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si, "Erro", Erro)
                Exit Sub
            End If
        Next

        Try
            Log.Escrever(Modulo.Cadastros, Telas.Funcionarios, Acao_BASICO.Remover, "Apagou " & Lista_Remocao.Count & " filial(ais) restrita(s) do funcionário Ordem:" & Me._Tela_Pai.Controlador.Linha.Ordem & " Código:" & Me._Tela_Pai.Controlador.Linha.Codigo & " Apelido:" & Me.Tela_Pai.Controlador.Linha.Apelido)
            ' An emptied restricted list sends focus back to B_Adicionar_Restrito.
            If Me._Tela_Pai.Controlador.Controlador_Filiais_Restrito.Lista.Count = 0 Then
                Dialogo.Retorno_Foco = Me.B_Adicionar_Restrito
            End If
            If S9_Ambiente.Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado = True AndAlso Erro = "" Then
                For Cont = 0 To Lista_Remocao.Count - 1
                    Mensagem_Log = " - Código: " & Lista_Remocao(Cont).Codigo & ", Nome: " & Lista_Remocao(Cont).Nome
                    Me.Tela_Pai.Grava_Log("Removeu Filial Restrita." & Mensagem_Log, Funcoes_Util_Dados.Tipo_Log.Exclusao)
                Next
            End If
        Catch ex As Exception
            Erro = ex.Message
        End Try

        If Erro <> "" Then
            Dim Dlg As New S9_Funcoes.Dialogo(Me._Tela_Pai.Tela_Raiz, Me._Tela_Pai.Tela_Em_Si, "Erro", "Houve o erro abaixo ao remover a filial." & vbCrLf & vbCrLf & Erro, , , False,, , , Me.B_Apagar_Restrito)
            Exit Sub
        End If

    End Sub


    ''' <summary>
    ''' Keeps the open help popup so repeated clicks reuse it; a new one is created only when none
    ''' exists or the last one reports Fechado.
    ''' </summary>
    Dim pop_Ajuda_Acesso_Permitido As Ajuda_Acesso_Permitido_Funcionarios
    Private Sub B_Ajuda_Acesso_Permitido_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Acesso_Permitido.MouseUp
        If pop_Ajuda_Acesso_Permitido Is Nothing OrElse pop_Ajuda_Acesso_Permitido.Situacao = JaltaRioPopup_Situacao.Fechado Then
            pop_Ajuda_Acesso_Permitido = New Ajuda_Acesso_Permitido_Funcionarios
            pop_Ajuda_Acesso_Permitido.Mostrar(Me, Me.B_Ajuda_Acesso_Permitido)
        End If
    End Sub

    ''' <summary>
    ''' Same reuse rule for the restricted-access help popup.
    ''' </summary>
    Dim pop_Ajuda_Acesso_Restrito As Ajuda_Acesso_Restrito_Funcionarios
    Private Sub B_Ajuda_Acesso_Restrito_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Acesso_Restrito.MouseUp
        If pop_Ajuda_Acesso_Restrito Is Nothing OrElse pop_Ajuda_Acesso_Restrito.Situacao = JaltaRioPopup_Situacao.Fechado Then
            pop_Ajuda_Acesso_Restrito = New Ajuda_Acesso_Restrito_Funcionarios
            pop_Ajuda_Acesso_Restrito.Mostrar(Me, Me.B_Ajuda_Acesso_Restrito)
        End If
    End Sub

    ''' <summary>
    ''' Same reuse rule for the branch help popup, anchored to B_Ajuda_Filial.
    ''' </summary>
    Dim pop_Ajuda_Filial As Ajuda_Filial_Funcionarios
    Private Sub B_Ajuda_Filial_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Filial.MouseUp
        If pop_Ajuda_Filial Is Nothing OrElse pop_Ajuda_Filial.Situacao = JaltaRioPopup_Situacao.Fechado Then
            pop_Ajuda_Filial = New Ajuda_Filial_Funcionarios
            pop_Ajuda_Filial.Mostrar(Me, Me.B_Ajuda_Filial)
        End If
    End Sub
#End Region

End Class
