Imports S9_Ambiente

Namespace Util

    ''' <summary>
    ''' Opens the context of the database the program is working on.
    ''' </summary>
    Public Module ContextoFactory

        ''' <summary>
        ''' The offline database while the program works offline (Base_OffLine), the main one
        ''' otherwise.
        ''' </summary>
        Public Function Conectar() As S9DbContext
            If Ambiente.Banco_Dados.Base_OffLine AndAlso Not String.IsNullOrWhiteSpace(Ambiente.Banco_Dados.Conexao_Shop9_Offline) Then
                Return S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9_Offline, Ambiente.Banco_Dados.Caminho_ArqID)
            End If
            Return S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        End Function

    End Module

End Namespace
