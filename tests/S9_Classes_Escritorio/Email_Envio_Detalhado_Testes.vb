Imports S9_Classes
Imports Xunit

Public Class Email_Envio_Detalhado_Testes

    <Fact>
    Public Sub Imagem_Da_Configuracao_Vai_Ao_Fim_Do_Corpo_Da_Mensagem()
        Assert.Equal("<html><body>Oi<p><img src=""data:image/jpeg;base64,QUJD"" /></p></body></html>",
                     Classe_Email_Envio_Detalhado.Html_Com_Imagem("<html><body>Oi</body></html>", "QUJD"))
        Assert.Equal("Oi<p><img src=""data:image/jpeg;base64,QUJD"" /></p>", Classe_Email_Envio_Detalhado.Html_Com_Imagem("Oi", "QUJD"))
        Assert.Equal("Oi", Classe_Email_Envio_Detalhado.Html_Com_Imagem("Oi", ""))
    End Sub

End Class
