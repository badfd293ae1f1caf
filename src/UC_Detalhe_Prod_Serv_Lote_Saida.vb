' Configures the shared lot-detail control as an output screen with lot search, driven by a
' settings object that supplies today's date and the expired-lot policy. Valida_Item replaces the
' base validation and blocks expired lots only when that policy is on. Validar_Vencimento_Lote
' returns a warning text for any expired lot, whatever the policy.
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente

Public Class UC_Detalhe_Prod_Serv_Lote_Saida
    Inherits ProdServLoteDetail
    Private _Controlador_Configuracoes As Classe_Configuracoes_Tela_Saida
    Public Sub New(Controlador_Configuracoes As Classe_Configuracoes_Tela_Saida, Optional ByVal Retorno_Foco As Windows.Controls.Control = Nothing)
        MyBase.New()
        Tela_Saida = True

        Numero_Lote.Busca = True
        _Controlador_Configuracoes = Controlador_Configuracoes

        _Retorno_Foco = Retorno_Foco
    End Sub

    Public Overrides Sub Valida_Item(Item As View_Movimento_Prod_Serv_Lote)
        ' Takes today's date from the settings object, not from the local clock.
        Dim Hoje As Date = _Controlador_Configuracoes.MSSQL_GetDate

        If _Controlador_Configuracoes.NAO_PERMITE_LOTE_VENCIDO = True Then
            If Item.Data_Validade < Hoje Then
                Throw New S9_Excecao.Excecoes.Validacao.Valor_Invalido("Data_Validade", Item.Data_Validade, New Object() {Now}, "Este lote está vencido e a tela está configurada para não aceitar lotes vencidos.")
            End If
        End If

    End Sub

    Public Overrides Function Validar_Vencimento_Lote(Item As View_Movimento_Prod_Serv_Lote) As String
        Dim Hoje As Date = _Controlador_Configuracoes.MSSQL_GetDate

        If Item.Data_Validade < Hoje Then
            Return "Atenção, este lote venceu em " & Item.Data_Validade & "."
        End If
        Return ""
    End Function
End Class
