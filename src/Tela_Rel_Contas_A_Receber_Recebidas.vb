' Runs this screen's report print flow and queues filter and focus changes onto the WPF
' dispatcher. Imprimir shows a circular wait overlay, awaits the controller's account search,
' opens the report and writes a Financeiro log entry. When a validation exception is thrown, it
' maps the exception's field name to the control that owns that field, sets that control's error
' message and hands a warning to the overlay's hide call. The helper methods use BeginInvoke, so
' they return at once and the change is applied later on the screen's thread.
Imports System.Threading.Tasks
Imports System.Windows.Controls.Primitives
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Telas.Tela_Principal
Imports S9_Utilitarios_Dados
Imports S9_Ambiente
Imports System.Windows.Forms
Imports S9_Funcoes
Imports S9_Relatorios
Imports S9_Reports_Util
Imports S9_Telas.Ucs_Funcoes
Imports S9_Excecao.Excecoes
Imports System.Windows

Partial Public Class Tela_Rel_Contas_A_Receber_Recebidas

#Region " Métodos dos Textos dos Filtros "

    ''' <summary>
    ''' A Sub() lambda cannot be passed straight to BeginInvoke, which takes a System.Delegate, so
    ''' this parameterless type gives the lambdas below a concrete delegate to convert to.
    ''' </summary>
    Private Delegate Sub Delegate_Frases()

    ''' <summary>
    ''' The assignment is only queued at Normal priority, so reading Filtro.Text right after this
    ''' call can still return the old text until the dispatcher runs the delegate.
    ''' </summary>
    Private Sub Atribuir_Texto(ByVal Frase As String, ByVal _
                                Filtro As JaltaRioControls.JaltaRioTextBox_Floating)
        Me.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal,
                                    New Delegate_Frases(Sub()
            Filtro.Text = Frase
        End Sub))
    End Sub

    ''' <summary>
    ''' Follows the same queued pattern as Atribuir_Texto and reuses Delegate_Frases, since both
    ''' need only a parameterless Sub. Items queued at the same priority run in the order they were
    ''' queued.
    ''' </summary>
    Private Sub Atribuir_Visibilidade(ByVal Visibilidade As Visibility, ByVal _
                    Filtro As JaltaRioControls.JaltaRioTextBox_Floating)
        Me.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal,
                                    New Delegate_Frases(Sub()
            Filtro.Visibility = Visibilidade
        End Sub))
    End Sub

#End Region

#Region " Métodos "

    ''' <summary>
    ''' Abrir_Relatorio runs only after Pesquisar_Contas completes without throwing, and the log
    ''' entry is written only after both. Any exception skips the remaining steps and lands in one
    ''' of the Catch blocks.
    ''' </summary>
    Private Async Function Imprimir() As Task
        Me._Tela_Espera = New Espera_Circular()
        Modulo_Animacoes.Exibir_Tela(Me._Tela_Espera, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        ' Dono is typed as Object so that any control can be stored in it, and Mensagem_Erro is
        ' then set on it late-bound. It stays Nothing when no Case matches.
        Dim Dono As Object = Nothing

        Try
            Await Me._Controlador.Pesquisar_Contas()
            Me._Controlador.Abrir_Relatorio()
            Dim Descricao As String = "Imprimiu relatório - " & JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Me._Controlador.Tipo)
            ' The logged screen depends on Tipo_Relatorio: Contas_A_Receber logs against
            ' Rel_Contas_A_Receber, and any other value logs against Rel_Contas_Recebidas.
            Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Financeiro,
                         If(Me._Controlador.Tipo_Relatorio = Enumerador.Relatorios.Tipo_Relatorios_Contas.Contas_A_Receber,
                            S9_Classe_Dados.Util.Log.[Enum].Telas.Rel_Contas_A_Receber,
                            S9_Classe_Dados.Util.Log.[Enum].Telas.Rel_Contas_Recebidas),
                         S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Imprimir, Descricao)
            ' This success path hides the overlay with no callback. Every Catch below hides it
            ' too, each passing its own warning as the callback.
            Modulo_Animacoes.Ocultar_Tela(Me._Tela_Espera, 300, 0, True, Nothing, False, Nothing)
        Catch ex As Campo_Obrigatorio_Branco
            ' Nome_Campo must equal one of these literals. An unmatched name leaves Dono as
            ' Nothing and marks no field, but the warning is still shown.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    Dono = Me.Data_De
                    Me.Data_De.Mensagem_Erro = ex.Message
                Case "Data Final"
                    Dono = Me.Data_Ate
                    Me.Data_Ate.Mensagem_Erro = ex.Message
                Case "Cidade"
                    Dono = Me.Cidade
                    Dono.Mensagem_Erro = ex.Message
                Case "Tipo_Cliente"
                    Dono = Me.Cbo_Tipos_Clientes
                    Dono.Mensagem_Erro = ex.Message
                Case "Plano_3"
                    Dono = Me.Plano3
                    Dono.Mensagem_Erro = ex.Message
                Case "Filial"
                    Dono = Me.Filial
                    Dono.Mensagem_Erro = ex.Message
                ' Neither print-related name has an input field to mark, so the print button is
                ' used as the warning's owner and no Mensagem_Erro is set.
                Case "Notas_Impressas"
                    Dono = Me.btnImprimir
                Case "Nota_Por_Cupom"
                    Dono = Me.btnImprimir
            End Select
            ' The warning is passed to Ocultar_Tela as its Opacidade_CallBack instead of being
            ' shown at once. The lambda captures ex and Dono.
            Modulo_Animacoes.Ocultar_Tela(Me._Tela_Espera, 300, 0, True, New Animacoes.Opacidade_CallBack(Sub() MostrarAvisoCampoObrigatorio(ex, Dono)), False, Nothing)
        Catch ex As Campo_Corporate
            ' Here "Data" maps to the Cbo_Filtro_Data combo, not to the Data_De or Data_Ate
            ' pickers used by the required-field handler.
            Select Case ex.Nome_Campo
                Case "Filial"
                    Dono = Me.Filial
                    Dono.Mensagem_Erro = ex.Message
                Case "Data"
                    Dono = Me.Cbo_Filtro_Data
                    Dono.Mensagem_Erro = ex.Message
            End Select
            Modulo_Animacoes.Ocultar_Tela(Me._Tela_Espera, 300, 0, True, New Animacoes.Opacidade_CallBack(Sub() MostrarAvisoCampoCorporate(ex, Dono)), False, Nothing)
        Catch ex As Campo_Incorreto
            ' Only "Filial Acesso" is mapped, and it marks the same Filial control that the other
            ' handlers use for "Filial".
            Select Case ex.Nome_Campo
                Case "Filial Acesso"
                    Dono = Me.Filial
                    Me.Filial.Mensagem_Erro = ex.Message
            End Select
            Modulo_Animacoes.Ocultar_Tela(Me._Tela_Espera, 300, 0, True, New Animacoes.Opacidade_CallBack(Sub() MostrarAvisoCampoIncorreto(ex, Dono)), False, Nothing)
        Catch ex As Exception
            ' No earlier Catch ran before this one, so Dono is always Nothing when
            ' MostrarErroGenerico receives it.
            Modulo_Animacoes.Ocultar_Tela(Me._Tela_Espera, 300, 0, True, New Animacoes.Opacidade_CallBack(Sub() MostrarErroGenerico(ex, Dono)), False, Nothing)
        End Try
    End Function

#End Region

#Region " Delegates "


#End Region

#Region " Métodos das Telas "

    Private Delegate Sub Delegate_Campos_Controles()

#End Region

#Region " Métodos para Focar na primeira Textbox "

    ''' <summary>
    ''' This type exists so the focus lambda below can be converted to the System.Delegate that
    ''' BeginInvoke accepts.
    ''' </summary>
    Private Delegate Sub Delegate_Foco_Contas_A_Pagar()

    ''' <summary>
    ''' Focus is requested through a queued dispatcher call, so it is applied after any work already
    ''' queued at Normal or higher priority, such as pending Atribuir_Texto updates.
    ''' </summary>
    Private Sub Foco_Contas_A_Pagar()
        Me.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal,
                                        New Delegate_Foco_Contas_A_Pagar(Sub()
            Me.Data_De.Focus()
        End Sub))
    End Sub

#End Region

#Region " Métodos do Carregar_Relatorios "

    Private Delegate Sub Delegate_Carregar_Relatorio()

#End Region

#Region " Métodos para Carregar_Filiais "

    Private Delegate Sub Delegate_Carregar_Filiais()

#End Region

#Region " Métodos para Inserir_Usuário Lista do SUp "

    Private Delegate Sub Delegate_Inserir_Lista()

#End Region

#Region " Métodos da ordenação das tabs "

    Private Delegate Sub Delegate_Ordenacao_Paginas_Tabcontrol()

#End Region

#Region " Métodos do Carregar_Tipos_Situações "

    Private Delegate Sub Delegate_Carregar_Tipos_Situações()

#End Region

#Region " Métodos do Carregar_Tipos_Situações "

    Private Delegate Sub Delegate_Union_Situacao()

#End Region

#Region " Métodos Carregar_Tipos_Contas "

    Private Delegate Sub Delegate_Carregar_Tipos_Contas()

#End Region

#Region " Métodos Carregar_Tipos_Consignado "

    Private Delegate Sub Delegate_Carregar_Tipos_Consignados()

#End Region

#Region " Métodos para selecionar mes corrente "

    Private Delegate Sub Delegate_Selecionar_Mes_Data()

#End Region

#Region " Métodos para passar a data "

    Private Delegate Sub Delegate_Passar_Data()

#End Region

#Region " Métodos "

    Private Delegate Sub Delegate_Ativar_Botoes()

    Private Delegate Sub Delegate_Nome_Tela()

#End Region

#Region " Botões Pesquisar , Fechar e Limpar "

    Private Delegate Sub Delegate_Pesquisar()

#End Region

#Region " Métodos para inserir um contato na lista auxiliar "

    Private Delegate Sub Carregar_Contato()

#End Region

End Class
