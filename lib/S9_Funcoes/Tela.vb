''' <summary>
''' The password screen a class opens when it is asked to start a password check (Inicializar_Senha):
''' Libera_Senha asks a user with the right to release the operation for his password.
''' </summary>
Public Enum Tela
    Libera_Senha = 1
End Enum
