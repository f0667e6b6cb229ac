Imports System.Data.Entity.Core.Objects
Imports lannoTia

''' <summary>
''' The jobs that read the company database (MariaDB, as run.sh starts it).
''' </summary>
Public Class BaseDadosTests

    Private Sub Familias(Empresa As String, ParamArray Linhas()() As String)
        Sql(Empresa, "DELETE FROM FAMILIA")
        For Each Linha In Linhas
            Sql(Empresa, "INSERT INTO FAMILIA (COD, DESCR, GRUPO) VALUES (@p0, @p1, @p2)", Linha)
        Next
    End Sub

    <Fact>
    Public Sub FamiliasGet_DaAsFamiliasDaEmpresaPorCodigo()
        ' F02 is inserted before F01, so the expected F01 first shows that FamiliasGet orders by
        ' code, not by insertion.
        Familias("GRILO", {"F02", "Pneus", "G1"}, {"F01", "Jantes", "G2"})
        Using Api As New NextApi
            Dim Resultado = Api.FamiliasGet("GRILO")
            Assert.Equal(EGRResult.EnumResultType.success, Resultado.resType)
            Assert.Equal({"F01|Jantes|G2", "F02|Pneus|G1"}, Resultado.Familias.Select(Function(f) f.Codigo & "|" & f.Nome & "|" & f.Grupo))
        End Using
    End Sub

    <Fact>
    Public Sub GriloEsp_LeABaseEspanhola_QualquerOutraAPortuguesa()
        ' Each company gets a different family, so the single code returned shows which database
        ' was read. The lower-case "griloesp" still reaches GRILOESP's table, and an unknown name
        ' reads the table that GRILO's rows went into.
        Familias("GRILO", {"P01", "Portuguesa", "G"})
        Familias("GRILOESP", {"E01", "Espanhola", "G"})
        Using Api As New NextApi
            Assert.Equal("E01", Api.FamiliasGet("griloesp").Familias.Single.Codigo)
            Assert.Equal("P01", Api.FamiliasGet("OUTRA").Familias.Single.Codigo)
            Assert.Equal("P01", Api.FamiliasGet("").Familias.Single.Codigo)
        End Using
    End Sub

    <Fact>
    Public Sub FamiliasGet_SemFamilias_DaListaVazia()
        ' The table is only emptied here, so FamiliasGet must still report success with an empty
        ' list rather than an error.
        Familias("GRILO")
        Using Api As New NextApi
            Dim Resultado = Api.FamiliasGet("GRILO")
            Assert.Equal(EGRResult.EnumResultType.success, Resultado.resType)
            Assert.Empty(Resultado.Familias)
        End Using
    End Sub

    <Fact>
    Public Sub DocumentosDoProcessoGet_DaAsChavesPorAnoTipoSerieNumero()
        Sql("GRILO", "DELETE FROM DOCGCCAB")
        ' Five headers are in process P1, in mixed order, and one is in P2, which must be left
        ' out. The expected order follows the OrderBy in Documentos. Year first puts 2025 FAC 9
        ' ahead. Within 2026, ENC comes before FAC. ENC series 1 (7) comes before series 2 (2).
        ' FAC numbers 3 and 5 come in number order.
        For Each Doc In {({"FAC", "1", 2026, 5, "P1"}), ({"ENC", "2", 2026, 2, "P1"}), ({"ENC", "1", 2026, 7, "P1"}),
                         ({"FAC", "1", 2025, 9, "P1"}), ({"FAC", "1", 2026, 3, "P1"}), ({"FAC", "1", 2026, 4, "P2"})}
            Sql("GRILO", "INSERT INTO DOCGCCAB (TPDOC, SERIE, ANO, NNUMDOC, PROCESSO) VALUES (@p0, @p1, @p2, @p3, @p4)", Doc)
        Next
        Using Api As New NextApi
            Dim Resultado = Api.DocumentosDoProcessoGet("GRILO", "P1")
            Assert.Equal(EGRResult.EnumResultType.success, Resultado.resType)
            Assert.Equal({"2025 FAC 1 9", "2026 ENC 1 7", "2026 ENC 2 2", "2026 FAC 1 3", "2026 FAC 1 5"},
                         Resultado.Docs.Select(Function(d) d.Ano & " " & d.Tipo & " " & d.Serie & " " & d.Numero))
            ' The same process code in GRILOESP gives only that database's one document, series
            ' "E", so the query runs on the named company's database.
            Sql("GRILOESP", "DELETE FROM DOCGCCAB")
            Sql("GRILOESP", "INSERT INTO DOCGCCAB (TPDOC, SERIE, ANO, NNUMDOC, PROCESSO) VALUES (@p0, @p1, @p2, @p3, @p4)", "FAC", "E", 2026, 1, "P1")
            Assert.Equal("E", Api.DocumentosDoProcessoGet("GRILOESP", "P1").Docs.Single.Serie)
            ' Documentos.DocumentosDoProcessoGet returns Nothing when nothing matches, yet the API
            ' result is expected to be success with an empty Docs.
            Dim Desconhecido = Api.DocumentosDoProcessoGet("GRILO", "NAO-EXISTE")
            Assert.Equal(EGRResult.EnumResultType.success, Desconhecido.resType)
            Assert.Empty(Desconhecido.Docs)
        End Using
    End Sub

    <Fact>
    Public Sub CodigoDaMorada_DaOCodigoDaMoradaDoCliente_OuVazio()
        Sql("GRILO", "DELETE FROM MORADAS")
        ' C001 has two addresses and C002 has one. C002's "Rua A" has the same postal code as
        ' C001's M1, so finding M3 shows that the customer is part of the match. TPTERC is always
        ' 1 and is not used by CodigoDaMorada.
        For Each Morada In {({"C001", "M1", "Rua A", "1000-001"}), ({"C001", "M2", "Rua B", "1000-001"}), ({"C002", "M3", "Rua A", "1000-001"})}
            Sql("GRILO", "INSERT INTO MORADAS (TPTERC, TERCEIRO, CDMORADA, MORADA, CDPOSTAL) VALUES (1, @p0, @p1, @p2, @p3)", Morada)
        Next
        Dim Sett As New welroVia.Settings
        Using Clientes As New welroVia.Clientes(New welroVia.WinLogger, Sett)
            Assert.Equal("M2", Clientes.CodigoDaMorada("C001", "Rua B", "1000-001"))
            Assert.Equal("M3", Clientes.CodigoDaMorada("C002", "Rua A", "1000-001"))
            ' The right customer and street with another postal code gives "", since all three
            ' columns must match.
            Assert.Equal("", Clientes.CodigoDaMorada("C001", "Rua B", "9999-999"))
            Assert.Equal("", Clientes.CodigoDaMorada("C404", "Rua A", "1000-001"))
        End Using
    End Sub

    <Fact>
    Public Sub ArtigoDaWeb_SomaOStockEDaOsPrecosComESemIva()
        Sql("GRILO", "DELETE FROM ARTIGOS")
        Sql("GRILO", "DELETE FROM ARTARM")
        ' ART1 has IVA 23, PVP1 100 and PVP2 50. Its stock is 5 in A1 plus 2.5 in A2, which gives
        ' 7.5, while ART2's 9 must not be counted. The prices with VAT are 100 × 1.23 = 123 and 50
        ' × 1.23 = 61.5.
        Sql("GRILO", "INSERT INTO ARTIGOS (CODIGO, DESCR, IVA, FAMILIA, PVP1, PVP2, PVP3) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)", "ART1", "Pneu", 23, "F01", 100D, 50D, 0D)
        For Each Stock In {({"ART1", "A1", 5D}), ({"ART1", "A2", 2.5D}), ({"ART2", "A1", 9D})}
            Sql("GRILO", "INSERT INTO ARTARM (ARTIGO, ARMAZEM, STOCK) VALUES (@p0, @p1, @p2)", Stock)
        Next
        Using Db = Contexto("GRILO")
            Dim Artigo = Db.velvovo_EGR_WS_ArtigoDaWeb_Get("ART1").Single
            Assert.Equal("Pneu", Artigo.Nome)
            Assert.Equal("F01", Artigo.Familia)
            Assert.Equal(7.5D, Artigo.StockDisponivel)
            Assert.Equal(123D, Artigo.Pvp1ComIva)
            Assert.Equal(100D, Artigo.Pvp1SemIva)
            Assert.Equal(61.5D, Artigo.Pvp2ComIva)
            ' An unknown code gives no rows rather than an error.
            Assert.Empty(Db.velvovo_EGR_WS_ArtigoDaWeb_Get("NAO-EXISTE"))
        End Using
    End Sub

    <Fact>
    Public Sub ClienteDaWebPorCodigo_DaOClienteComAsColunasDeCLIENTES()
        Sql("GRILO", "DELETE FROM CLIENTES")
        Sql("GRILO", "INSERT INTO CLIENTES (CODIGO, NOME, LOCAL, CDPOSTAL, TELEX, NIB, NCONTRIB, EMAIL) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)",
            "C001", "Cliente Um", "Lisboa", "1000-001", "912345678", "0035", "500100200", "c1@exemplo.pt")
        Using Db = Contexto("GRILO")
            Dim Cliente = Db.velvovo_EGR_WS_ClienteDaWebPorCodigo_Get("C001").Single
            Assert.Equal({"Cliente Um", "Lisboa", "1000-001", "912345678", "0035", "500100200", "c1@exemplo.pt"},
                         {Cliente.Nome, Cliente.Localidade, Cliente.CodigoPostal, Cliente.Telemovel, Cliente.Nin, Cliente.NumeroContribuinte, Cliente.Email})
            Assert.Null(Cliente.Telefone)
        End Using
    End Sub

    <Fact>
    Public Sub FamiliasPaginados_DaAPaginaPelaOrdemPedida_EOTotal()
        ' By name, the families sort as F03 Aa, F02 Bb, F04 Cc, F01 Dd and F05 Ee. Page 2 of size
        ' 2 is therefore F04 and F01. By group they sort G0 F05, G1 F02, G2 F04, G3 F01 and G4
        ' F03, so page 1 is F05 and F02. With no order, code order makes page 3 just F05. With no
        ' page, all 5 come back despite the size of 2.
        Familias("GRILO", {"F01", "Dd", "G3"}, {"F02", "Bb", "G1"}, {"F03", "Aa", "G4"}, {"F04", "Cc", "G2"}, {"F05", "Ee", "G0"})
        Using Db = Contexto("GRILO")
            Assert.Equal({"F04", "F01"}, Db.velvovo_EGR_WS_FamiliasPaginados_Get(2, 2, "Nome").Select(Function(f) f.Codigo))
            Assert.Equal({"F05", "F02"}, Db.velvovo_EGR_WS_FamiliasPaginados_Get(1, 2, "Grupo").Select(Function(f) f.Codigo))
            Assert.Equal({"F05"}, Db.velvovo_EGR_WS_FamiliasPaginados_Get(3, 2, Nothing).Select(Function(f) f.Codigo))
            Assert.Equal(5, Db.velvovo_EGR_WS_FamiliasPaginados_Get(Nothing, 2, Nothing).Count)
            ' The total arrives through the output ObjectParameter after the call. It counts every
            ' family, 5, whatever page was read before.
            Dim Total As New ObjectParameter("total", GetType(Integer))
            Db.velvovo_EGR_WS_FamiliasPaginadosTotal_Get(Total)
            Assert.Equal(5, CInt(Total.Value))
        End Using
    End Sub
End Class
