Namespace Enumerador.Financeiro

    Public Enum Tipo_Cartao
        <Enumerador(7, "Cartão de Débito")> Débito
    End Enum

End Namespace
