Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento

''' <summary>What the current employee may do with the e-mails of the NF-e (or, for NFCe, of the NFC-e) of a movement.</summary>
Public Class Classe_Movimento_NFe_Permissoes_Email
    Inherits Permissoes_Email

    Public Sub New(Optional Identificacao_Documento As Identificacao_Documento = Identificacao_Documento.NFe)
        MyBase.New(If(Identificacao_Documento = Identificacao_Documento.NFCe, "NFCe", "NFe"), CInt(Ambiente.Usuario_Atual.Instancia.Ordem))
    End Sub

End Class
