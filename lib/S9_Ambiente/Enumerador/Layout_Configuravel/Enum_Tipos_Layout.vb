Namespace Enumerador.Layout_Configuravel

    Public Enum Enum_Tipos_Layout
        Requisicao
        Transportadora_Em_Massa
        Recibo
        Layout
        Transportadora
        Etiquetas
        Ticket_Matricial
        Ticket_Nao_Fiscal
        Etiqueta_Nota_Fiscal
        Etiqueta_Pre_Cadastrada
        Recibo_PIMACO
        Carne_PIMACO
    End Enum

End Namespace
