Partial Public Module Ambiente

    ''' <summary>
    ''' SAT (fiscal equipment) settings of the branch.
    ''' </summary>
    Public Class SAT

        Public Shared Property Tem_SAT As Boolean

        ''' <summary>CNPJ of the software house, sent with the SAT activation.</summary>
        Public Shared Property CNPJ_Desenvolvedor As String = ""

    End Class

End Module
