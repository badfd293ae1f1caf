''' <summary>The required fields of the general panel, checked before the report is printed.</summary>
Partial Public Class UC_Rel_Produtos_Sem_Movimentacao_Geral

    ''' <summary>The message of the first required field left empty (the branch, the period's dates); Nothing when all are filled.</summary>
    Public Function Valida_Campos_Obrigatorios() As String
        If String.IsNullOrWhiteSpace(Busca_Filial.Text) Then Return "O campo 'Filial' deve ser preenchido."
        If Not DatePicker_Data_Inicial.Data_Selecionada.HasValue Then Return "Informe a data inicial."
        If Not DatePicker_Data_Final.Data_Selecionada.HasValue Then Return "Informe a data final."
        Return Nothing
    End Function

End Class
