Namespace Enumerador.Financeiro

    Public Enum Instrucao_Bancaria
        Registro_CNAB240
        Registro_CNAB400
        Pagamento_Eletronico_CNAB240
    End Enum

End Namespace
