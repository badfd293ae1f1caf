Namespace Enumerador.Tela

    Public Enum Minha_Lista
        Centro_Resultado
        Cliente_CPF_CNPJ
        Cliente_Classificacao
        Cliente_Email
        Cliente_Nome_Razao
        Cliente_Telefone
        Codigo_Documento
        Credito_Cliente
        NumSeq_RecebimentoTEF
        Quantidade_Parcelas_Negociadas
        Quantidade_Parcelas_Quitadas
        Telefone_Indisponivel
        Valor_Acrescimo
        Valor_Base_Conta_Mes_Ano_Selecionado
        Valor_Somatoria_Itens_Selecionados
    End Enum

End Namespace
