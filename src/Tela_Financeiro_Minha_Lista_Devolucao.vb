' Abstract screen that specializes the "Minha Lista" maintenance list for returning cheques. The
' user picks cheques in either grid, and Clicou_Executar_Acao copies the selection and its totals
' into the devolution controller, then opens DevolucaoDescontadosDepositadosControl on that
' controller. When that panel raises Confirmou, each cheque held by the controller is written to
' the financial log. B_Adicionar_Click keeps the list to one account kind, either all Cheque_Prazo
' or none, before the base class adds anything.
Imports S9_Telas.Animacoes
Imports System.Data.Objects
Imports System.Data.Entity.Validation
Imports S9_Ambiente.Enumerador
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports S9_Funcoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Classes
Imports S9_Classes.Math
Imports System.Data.Linq.SqlClient
Imports S9_Classe_Dados
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Telas.Avulsos.Financeiro
Imports S9_Recursos.S9_Icones
Imports JaltaRio_Funcoes

Imports S9_Classes.Classe_Financeiro_Contas_Manutencao_Devolucoes_v2
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports S9_Funcoes.Dialogo

Public MustInherit Class Tela_Financeiro_Minha_Lista_Devolucao
    Inherits Tela_Financeiro_Minha_Lista_Manutencao

    Sub New(Tela_Enum As Tela_Origem_Logs, Controlador As Classe_Financeiro_Contas_Manutencao_Devolucoes_v2, Titulo_Acao As String, Optional Estilo_Datagrid As String = Nothing, Optional Funcao_Valor_Somatoria As Func(Of IFinanceiro_Contas, Decimal) = Nothing)
        MyBase.New(Tela_Enum, Controlador, Titulo_Acao, Estilo_Datagrid, Nothing, Nothing, Funcao_Valor_Somatoria)
    End Sub

    Protected WithEvents _Tela_Dev_Cheques As DevolucaoDescontadosDepositadosControl

    ''' <summary>
    ''' Propriedade especializada do controlador da classe no qual é acessado na maioria dos comandos desta tela
    ''' </summary>
    ''' <remarks>Como essa propriedade é usada em quase todos os comandos, ao criar ela, é possível dar um Cast do objeto 'Controlador_Dados' passado atráves da interface e não diretamente na classe. Dessa forma o código escrito para acessar as propriedades específicas fica muito mais simples de ser lido.</remarks>
    Protected ReadOnly Property Controlador_Devolucao As Classe_Financeiro_Contas_Manutencao_Devolucoes_v2
        Get
            ' The cast runs on first access only, and the cached reference is reused afterwards.
            If _Controlador_Devolucao Is Nothing Then
                _Controlador_Devolucao = CType(Me.Controlador_Dados, Classe_Financeiro_Contas_Manutencao_Devolucoes_v2)
            End If
            Return _Controlador_Devolucao
        End Get
    End Property
    Dim _Controlador_Devolucao As Classe_Financeiro_Contas_Manutencao_Devolucoes_v2


    Public Overrides Sub Clicou_Executar_Acao()

        Try
            ' A panel is handed to the screens that fill it only when this opening builds one.
            _Tela_Dev_Cheques = Nothing
            ' The grid checked depends on Menu_Aberto: the filtered grid when it is False, and the
            ' personal list grid when it is True.
            If (Me.Menu_Aberto = False AndAlso Me.DataGrid_Lista_Filtrada.SelectedItems.Count = 0) OrElse (Me.Menu_Aberto = True AndAlso Me.DataGrid_Minha_Lista.SelectedItems.Count = 0) Then
                Dim D As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "Ao menos um cheque deve ser selecionado para ser devolvido.", Modal:=True, Raiz_Dialogo_Interno:="")
                Exit Sub
            End If

            Mostra_Esconde_Minha_Lista(True)

            Controlador_Devolucao.Lista_Cheques = Controlador.Lista_Selecionados
            Controlador_Devolucao.Valor_Total = Controlador.Valor_Somatoria_Lista_Selecionados
            ' Interest and fee totals are summed here over the selected items, while the overall
            ' total comes from the base controller's own selected-items sum.
            Controlador_Devolucao.Valor_Juros_Reais = Controlador.Lista_Selecionados.Sum(Function(F) F.Valor_Juros)
            Controlador_Devolucao.Valor_Taxa_Reais = Controlador.Lista_Selecionados.Sum(Function(F) F.Valor_Taxa)
            ' A checked Grupo_Parcelamentos filter makes this a Prazo action; otherwise it is
            ' Avulso.
            Controlador_Devolucao.Tipo_Acao = If(Filtro_Busca.Grupo_Parcelamentos.IsChecked, Tipos_De_Conta_Grupo.Prazo, Tipos_De_Conta_Grupo.Avulso)
            ' The key is reset on every opening, so a bank account chosen in an earlier run is not
            ' carried into the new panel.
            Controlador_Devolucao.Detalhe_Conta_Bancaria.Valor_Chave = 0

            _Tela_Dev_Cheques = New DevolucaoDescontadosDepositadosControl(Controlador_Devolucao)
            ' The callback moves focus to the confirm button once the panel is displayed.
            Modulo_Animacoes.Exibir_Tela(_Tela_Dev_Cheques, Tela_Raiz, Tela_Em_Si, True, 300, 0, , Sub() _Tela_Dev_Cheques.B_Confirmar_Renegociacao.Focus())

        Catch ex As Exception
            ' Any exception from the steps above ends the action with its message shown in a
            ' dialog.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Alinhamento_Texto:=TextAlignment.Center, Raiz_Dialogo_Interno:="")
        End Try

    End Sub


    Protected Overrides Sub B_Adicionar_Click()
        If Controlador.Lista_Filtrada_Selecionados.Count = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione ao menos um registro para incluir na lista.",,,, , Raiz_Dialogo_Interno:="", Alinhamento_Texto:=TextAlignment.Center)
        ElseIf Controlador.Minha_Lista.Count > 0 AndAlso ((Controlador.Minha_Lista.First.Tipo_Conta = Ex_Enumeradores.Ler_Codigo(Tipos_Conta.Cheque_Prazo) And Controlador.Lista_Filtrada_Selecionados.First.Tipo_Conta <> Ex_Enumeradores.Ler_Codigo(Tipos_Conta.Cheque_Prazo)) OrElse (Controlador.Minha_Lista.First.Tipo_Conta <> Ex_Enumeradores.Ler_Codigo(Tipos_Conta.Cheque_Prazo) And Controlador.Lista_Filtrada_Selecionados.First.Tipo_Conta = Ex_Enumeradores.Ler_Codigo(Tipos_Conta.Cheque_Prazo))) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Apenas um tipo de conta pode ser adicionado à 'Minha Lista'.",,,,,, Alinhamento_Texto:=TextAlignment.Center)
        Else
            MyBase.B_Adicionar_Click()
        End If
    End Sub

    ''' <summary>
    ''' The empty override means this screen makes no column visibility changes.
    ''' </summary>
    Protected Overrides Sub Alterar_Visibilidade_Colunas()

    End Sub



    Private Sub _Tela_Dev_Cheques_Confirmou() Handles _Tela_Dev_Cheques.Confirmou
        ' Each confirmed cheque gets one log line with its order, total to two decimals, due date
        ' as day/month/year, and cash order.
        For Each conta As IFinanceiro_Contas In Controlador_Devolucao.Lista_Cheques()

            Grava_Log("Conta " & conta.Ordem & " - Total: " & Format(conta.Valor_Total, "0.00") & " - Vencimento: " & Format(conta.Data_Vencimento, "dd/MM/yyyy") & " - Caixa ordem " & conta.Ordem_Caixa, Tipo_Log.Financeiro_Devolucao)

        Next

    End Sub


End Class
