Imports lannoTia

''' <summary>
''' The document jobs, through NextApi and the ERP API stand-in, as the host runs them.
''' </summary>
Public Class DocumentosTests

    ''' <summary>
    ''' Every line uses warehouse A1. The discount is given either as a composition string such as
    ''' "10+5" or as a flat rate Taxa.
    ''' </summary>
    Private Shared Function Linha(Artigo As String, Preco As Double, Quantidade As Double, Optional Composicao As String = Nothing, Optional Taxa As Double = 0) As EGRDocumentoComercialLin
        Return New EGRDocumentoComercialLin With {.Artigo = Artigo, .Armazem = "A1", .PrecoUnitario = Preco, .Quantidade = Quantidade,
                                                  .ComposicaoDesconto = Composicao, .TaxaDesconto = Taxa}
    End Function

    ''' <summary>
    ''' A FAC of series 1 for customer C001 in process P1, with no lines. Its number is left for the
    ''' insert to assign, so it stays 0 if the insert fails.
    ''' </summary>
    Private Shared Function NovoDocumento(Api As NextApi) As EGRDocumentoComercial
        Dim Doc = Api.DocumentoAlocar()
        Doc.Cab.Tipo = "FAC"
        Doc.Cab.Serie = 1
        Doc.Cab.Terceiro = "C001"
        Doc.Cab.Processo = "P1"
        Return Doc
    End Function

    ''' <summary>
    ''' Adds ART1 at 2 × 100 with "10+5" and ART2 at 3 × 10 with 20%, then requires the insert to
    ''' succeed, so callers get a numbered document.
    ''' </summary>
    Private Shared Function Inserido(Api As NextApi) As EGRDocumentoComercial
        Dim Doc = NovoDocumento(Api)
        Api.DocumentoAdicionarLinha(Doc, Linha("ART1", 100, 2, "10+5"))
        Api.DocumentoAdicionarLinha(Doc, Linha("ART2", 10, 3, Taxa:=20))
        Assert.Equal(EGRResult.EnumResultType.success, Api.DocumentoIns("GRILO", Doc).resType)
        Return Doc
    End Function

    <Fact>
    Public Sub DocumentoIns_NumeraECalculaLinhasETotais_EDocumentoGetLeOMesmo()
        Using Api As New NextApi
            Dim Doc = Inserido(Api)
            Assert.True(Doc.Cab.Numero > 0)
            Assert.Equal(2, Doc.Lns.Count)
            ' "10+5" on 100 is 90 then 85.5: one rate of 14.5.
            Assert.Equal(14.5, Doc.Lns(0).TaxaDesconto, 4)
            ' The value after discount is 2 × 85.5 = 171, so the discount is 200 − 171 = 29.
            Assert.Equal(29, Doc.Lns(0).ValorDesconto, 4)
            Assert.Equal(171, Doc.Lns(0).TotalComDesconto, 4)
            Assert.Equal(85.5, Doc.Lns(0).PrecoUnitarioComDesconto, 4)
            Assert.Equal(20, Doc.Lns(1).TaxaDesconto, 4)
            ' Goods are counted before discount: 200 + 30 = 230. The line discounts are 29 + 6,
            ' where 6 is 20% of 30, giving 35.
            Assert.Equal(230, Doc.Cab.TotalMercadoria, 4)
            Assert.Equal(35, Doc.Cab.DescontosLinha, 4)
            ' The net is 171 + 24 = 195. Tax of 44.85 is 23% of that, and 195 + 44.85 gives the
            ' 239.85 total.
            Assert.Equal(44.85, Doc.Cab.TotalIVA, 4)
            Assert.Equal(239.85, Doc.Cab.TotalDocumento, 4)

            Dim Lido = Api.DocumentoGet("GRILO", "FAC", Doc.Cab.Numero, 1, Doc.Cab.Ano)
            Assert.Equal(EGRResult.EnumResultType.success, Lido.resType)
            Assert.Equal(Doc.Cab.Numero, Lido.Cab.Numero)
            Assert.Equal("C001", Lido.Cab.Terceiro)
            Assert.Equal({"ART1", "ART2"}, Lido.Lns.Select(Function(l) l.Artigo))
            ' Lines are numbered from 1 in the order they were added.
            Assert.Equal({1, 2}, Lido.Lns.Select(Function(l) l.Linha))
            Assert.Equal(239.85, Lido.Cab.TotalDocumento, 4)
        End Using
    End Sub

    <Fact>
    Public Sub DocumentoInsEx_TomaAsLinhasDaCadeia_Chr0NaoIndicado()
        Using Api As New NextApi
            Dim Doc = NovoDocumento(Api)
            ' Fields are joined by Chr(255), and each line ends with Chr(254). Chr(0) marks a
            ' field as not given. The order is description, warehouse, article, discount
            ' composition, discount rate, price and quantity. The second line has no description,
            ' so ART2's code shows in its place.
            Dim Campos1 = {"Jante 15", "A2", "ART1", Chr(0), "10", "50", "2"}
            Dim Campos2 = {Chr(0), Chr(0), "ART2", "5+5", "0", "20", "1"}
            Dim Linhas = String.Join(Chr(255), Campos1) & Chr(254) & String.Join(Chr(255), Campos2) & Chr(254)
            Dim Resultado = Api.DocumentoInsEx("GRILO", Doc, Linhas)
            Assert.Equal(EGRResult.EnumResultType.success, Resultado.resType)
            Assert.True(Doc.Cab.Numero > 0)

            Dim Lido = Api.DocumentoGet("GRILO", "FAC", Doc.Cab.Numero, 1, Doc.Cab.Ano)
            Assert.Equal({"Jante 15", "ART2"}, Lido.Lns.Select(Function(l) l.ArtigoDescricao))
            Assert.Equal("A2", Lido.Lns(0).Armazem)
            Assert.Equal(10, Lido.Lns(0).TaxaDesconto, 4)
            ' "5+5" on 100 gives 95, then 90.25, which is one rate of 9.75.
            Assert.Equal(9.75, Lido.Lns(1).TaxaDesconto, 4)
            ' 50 × 2 + 20 × 1 = 120, before any discount.
            Assert.Equal(120, Lido.Cab.TotalMercadoria, 4)
        End Using
    End Sub

    <Fact>
    Public Sub DocumentoUpd_GuardaOCabecalhoAlterado()
        Using Api As New NextApi
            Dim Doc = Inserido(Api)
            ' Only the header changes. The read-back still has both lines, so the update keeps the
            ' stored lines.
            Doc.Cab.Processo = "P9"
            Doc.Cab.DescontoCab = 10
            Dim Resultado = Api.DocumentoUpd("GRILO", Doc)
            Assert.Equal(EGRResult.EnumResultType.success, Resultado.resType)

            Dim Lido = Api.DocumentoGet("GRILO", "FAC", Doc.Cab.Numero, 1, Doc.Cab.Ano)
            Assert.Equal("P9", Lido.Cab.Processo)
            Assert.Equal(2, Lido.Lns.Count)
            ' The header discount is 10% of the lines' value (171 + 24).
            Assert.Equal(19.5, Lido.Cab.DescontoCab, 4)

            ' A number that was never inserted makes the update an error rather than a new
            ' document.
            Doc.Cab.Numero = 99999
            Assert.Equal(EGRResult.EnumResultType.error, Api.DocumentoUpd("GRILO", Doc).resType)
        End Using
    End Sub

    <Fact>
    Public Sub DocumentoAlocar_AdicionarLinha_MontaODocumento()
        Using Api As New NextApi
            Dim Doc = Api.DocumentoAlocar()
            Dim Ln = Api.DocumentoAlocarLinha()
            Ln.Artigo = "ART1"
            Assert.Equal(EGRResult.EnumResultType.success, Api.DocumentoAdicionarLinha(Doc, Ln).resType)
            ' The line is added as the same object, not a copy.
            Assert.Same(Ln, Doc.Lns.Single)
            Assert.Equal(EGRResult.EnumResultType.error, Api.DocumentoAdicionarLinha(Doc, Nothing).resType)
            Assert.Equal(EGRResult.EnumResultType.error, Api.DocumentoAdicionarLinha(Nothing, Ln).resType)
            ' A document created with New rather than DocumentoAlocar is refused, as are a missing
            ' line and a missing document.
            Assert.Equal(EGRResult.EnumResultType.error, Api.DocumentoAdicionarLinha(New EGRDocumentoComercial, Ln).resType)
        End Using
    End Sub

    <Fact>
    Public Sub DocumentoNaoAlocado_DaErro()
        Using Api As New NextApi
            Dim Resultado = Api.DocumentoIns("GRILO", Nothing)
            Assert.Equal(EGRResult.EnumResultType.error, Resultado.resType)
            ' The message ends with a space. DocumentoInsEx and DocumentoUpd return exactly the
            ' same text.
            Assert.Equal("Documento não está alocado ", Resultado.resMessage)
            Resultado = Api.DocumentoInsEx("GRILO", Nothing, "")
            Assert.Equal("Documento não está alocado ", Resultado.resMessage)
            Resultado = Api.DocumentoUpd("GRILO", Nothing)
            Assert.Equal("Documento não está alocado ", Resultado.resMessage)
        End Using
    End Sub

    <Fact>
    Public Sub DocumentoGet_DeDocumentoQueNaoExiste_DaErro()
        Using Api As New NextApi
            Dim Lido = Api.DocumentoGet("GRILO", "FAC", 99999, 1, 2026)
            Assert.Equal(EGRResult.EnumResultType.error, Lido.resType)
            Assert.Contains("não existe", Lido.resMessage)
            ' Even on error, Lns is an empty list rather than Nothing.
            Assert.Empty(Lido.Lns)
        End Using
    End Sub

    <Fact>
    Public Sub DocumentoSemLinhas_RecusadoAoValidar()
        Using Api As New NextApi
            ' NovoDocumento gives a header with no lines, which is refused before anything is
            ' written.
            Dim Resultado = Api.DocumentoIns("GRILO", NovoDocumento(Api))
            Assert.Equal(EGRResult.EnumResultType.error, Resultado.resType)
            Assert.Equal("Documento sem linhas", Resultado.resMessage)
        End Using
    End Sub

    <Fact>
    Public Sub LinhaRecusadaPelaApi_DaErroENaoInsere()
        Using Api As New NextApi
            Dim Doc = NovoDocumento(Api)
            Api.DocumentoAdicionarLinha(Doc, Linha("ART1", 100, 2))
            ' The second line has no article, so the whole insert fails and no number is assigned.
            ' The valid first line is not saved on its own.
            Api.DocumentoAdicionarLinha(Doc, Linha(Nothing, 10, 1))
            Dim Resultado = Api.DocumentoIns("GRILO", Doc)
            Assert.Equal(EGRResult.EnumResultType.error, Resultado.resType)
            Assert.Equal("Erro ao processar Linhas : Linha sem artigo", Resultado.resMessage)
            Assert.Equal(0, Doc.Cab.Numero)

            Doc = NovoDocumento(Api)
            ' The same rule applies through DocumentoInsEx. Here the article field is empty rather
            ' than Chr(0).
            Dim Linhas = String.Join(Chr(255), {"Jante", "A1", "ART1", Chr(0), "0", "50", "1"}) & Chr(254) &
                         String.Join(Chr(255), {"Sem artigo", "A1", "", Chr(0), "0", "5", "1"})
            Resultado = Api.DocumentoInsEx("GRILO", Doc, Linhas)
            Assert.Equal("Erro ao processar Linhas : Linha sem artigo", Resultado.resMessage)
            Assert.Equal(0, Doc.Cab.Numero)
        End Using
    End Sub

    <Fact>
    Public Sub ApiRecusaOPrimeiroUtilizador_EntraOAlternativo()
        ' With ApiUser blank, only for the length of the lambda, the insert must still succeed.
        ComDefinicao("ApiUser", "",
            Sub()
                Using Api As New NextApi
                    Dim Doc = Inserido(Api)
                    Assert.True(Doc.Cab.Numero > 0)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub ApiRecusaAmbosOsUtilizadores_AMensagemDaApiChegaAoResultado()
        ' Both users are blank. Each ComDefinicao restores its key in Finally, the inner one
        ' first. The message has the form ApiInicializar builds, "Documentos::ApiInicializar Erro
        ' " followed by the API's diagnostics text.
        ComDefinicao("ApiUser", "",
            Sub()
                ComDefinicao("ApiUserAlt", "",
                    Sub()
                        Using Api As New NextApi
                            Dim Lido = Api.DocumentoGet("GRILO", "FAC", 1, 1, 2026)
                            Assert.Equal(EGRResult.EnumResultType.error, Lido.resType)
                            Assert.Equal("Documentos::ApiInicializar Erro Utilizador não indicado", Lido.resMessage)
                        End Using
                    End Sub)
            End Sub)
    End Sub
End Class
