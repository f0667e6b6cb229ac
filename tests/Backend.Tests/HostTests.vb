Imports System.Net

''' <summary>
''' The service as a client reaches it: the host program started as run.sh starts it, and a SOAP
''' request over HTTP.
''' </summary>
Public Class HostTests

    <Fact>
    Public Sub Anfitriao_PorSoap_DocumentoAdicionarLinhaDevolveODocumentoComALinha()
        ' The host runs under mono from the tests' output folder. Its standard output is
        ' redirected so its first line can be read.
        Dim Info As New ProcessStartInfo("mono", "NextApiHost.exe") With {
            .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory, .UseShellExecute = False, .RedirectStandardOutput = True}
        Using Anfitriao = Process.Start(Info)
            Try
                ' The host prints "NextApi: <address>" once it listens.
                Dim Endereco = Anfitriao.StandardOutput.ReadLine().Substring("NextApi: ".Length)
                ' Doc carries an empty d:Lns element, and ln gives only the article, in the data
                ' contract namespace of lannoTia.
                Dim Pedido = "<s:Envelope xmlns:s=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:d=""http://schemas.datacontract.org/2004/07/lannoTia""><s:Body>" &
                    "<DocumentoAdicionarLinha xmlns=""http://tempuri.org/""><Doc><d:Lns /></Doc><ln><d:Artigo>ART1</d:Artigo></ln></DocumentoAdicionarLinha>" &
                    "</s:Body></s:Envelope>"
                Dim Cliente As New WebClient
                Cliente.Headers.Add("Content-Type", "text/xml; charset=utf-8")
                ' SOAPAction must name the INextApi operation, in quotes, for the request to reach
                ' DocumentoAdicionarLinha.
                Cliente.Headers.Add("SOAPAction", """http://tempuri.org/INextApi/DocumentoAdicionarLinha""")
                Dim Resposta = XDocument.Parse(Cliente.UploadString(Endereco, Pedido))
                Dim d As XNamespace = "http://schemas.datacontract.org/2004/07/lannoTia"
                Assert.Equal("success", Resposta.Descendants(d + "resType").First.Value)
                ' The Doc element in the response must hold exactly one line, the ART1 that was
                ' sent.
                Assert.Equal("ART1", Resposta.Descendants(XName.Get("Doc", "http://tempuri.org/")).Descendants(d + "Artigo").Single.Value)
            Finally
                ' The host is stopped whether the asserts pass or fail.
                Anfitriao.Kill()
            End Try
        End Using
    End Sub
End Class
