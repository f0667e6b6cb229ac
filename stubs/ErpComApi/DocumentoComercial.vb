' Stand-in for the ERP's COM API (DocumentoComercial): a commercial document. The ERP
' is a whole host program and is not rebuilt: documents are kept in memory for the life of the
' process, shared by every API object.

''' <summary>
''' A document being built, or loaded from those kept. Methods answer 0 on success, else non-zero
''' with the reason in UltimaMensagem.
''' </summary>
<ProgId("SAGE1GCOAPI10.DocumentoComercial")>
Public Class DocumentoComercial
    Private Shared ReadOnly Guardados As New Dictionary(Of String, DocumentoComercial)

    Public ReadOnly Property Linhas As New LinhasDocumento
    Public Property Cab As DocumentoComercialCab
    Public Property Origem As Integer
    Public Property UltimaMensagem As String = ""
    Public Property AllLogFileMessages As String = ""

    Public Sub New()
        Cab = New DocumentoComercialCab(Linhas)
    End Sub

    Public Function SugereValoresLin(ByVal Linha As DocumentosGcLin, ParamArray Sugestoes() As Boolean) As Integer
        If String.IsNullOrEmpty(Linha.Descricao) Then Linha.Descricao = Linha.Artigo
        If Linha.TaxaIva = 0 Then Linha.TaxaIva = ParametrosAplicacao.TaxaIvaNacional
        Return 0
    End Function

    Public Function AdicionaLinha(ByVal Linha As DocumentosGcLin) As Integer
        If String.IsNullOrEmpty(Linha.Artigo) Then Return Erro("Linha sem artigo")
        Linha.NumeroDaLinha = Linhas.Count + 1
        Linhas.Itens.Add(Linha)
        Return 0
    End Function

    Public Function Validar() As Integer
        If String.IsNullOrEmpty(Cab.TipoDocumento) Then Return Erro("Tipo de documento não indicado")
        If String.IsNullOrEmpty(Cab.Serie) Then Return Erro("Série não indicada")
        If String.IsNullOrEmpty(Cab.Terceiro) Then Return Erro("Terceiro não indicado")
        If Linhas.Count = 0 Then Return Erro("Documento sem linhas")
        Return 0
    End Function

    ''' <summary>
    ''' Keeps the document under the next number of its type, series and year.
    ''' </summary>
    Public Function Inserir() As Integer
        SyncLock Guardados
            If Cab.Ano = 0 Then Cab.Ano = Today.Year
            Cab.Serie = Cab.Serie.Trim
            Cab.NossoNoDocumento = 1 + Guardados.Values.
                Where(Function(d) d.Cab.TipoDocumento = Cab.TipoDocumento AndAlso d.Cab.Serie = Cab.Serie AndAlso d.Cab.Ano = Cab.Ano).
                Select(Function(d) d.Cab.NossoNoDocumento).DefaultIfEmpty(0).Max()
            Guardados(Chave(Cab.TipoDocumento, Cab.Serie, Cab.Ano, Cab.NossoNoDocumento)) = Copia()
        End SyncLock
        Return 0
    End Function

    Public Function Finalizar(ByVal Ano As Integer, ByVal TipoDocumento As String, ByVal Serie As String, ByVal Numero As Integer) As Integer
        Return Ler(TipoDocumento, Numero, Serie, Ano)
    End Function

    Public Function Ler(ByVal TipoDocumento As String, ByVal Numero As Integer, ByVal Serie As String, ByVal Ano As Integer) As Integer
        Dim Guardado As DocumentoComercial = Nothing
        SyncLock Guardados
            If Not Guardados.TryGetValue(Chave(TipoDocumento, Serie, Ano, Numero), Guardado) Then
                Return Erro("Documento " & Chave(TipoDocumento, Serie, Ano, Numero) & " não existe")
            End If
            Cab = Guardado.Cab.Copia(Linhas)
            Linhas.Itens.Clear()
            Linhas.Itens.AddRange(Guardado.Linhas.Itens.Select(Function(l) l.Copia()))
        End SyncLock
        Return 0
    End Function

    ''' <summary>
    ''' Stores this header in place of the kept document's; the kept lines stay.
    ''' </summary>
    Public Function Alterar() As Integer
        Dim Guardado As DocumentoComercial = Nothing
        SyncLock Guardados
            If Not Guardados.TryGetValue(Chave(Cab.TipoDocumento, Cab.Serie, Cab.Ano, Cab.NossoNoDocumento), Guardado) Then
                Return Erro("Documento " & Chave(Cab.TipoDocumento, Cab.Serie, Cab.Ano, Cab.NossoNoDocumento) & " não existe")
            End If
            Guardado.Cab = Cab.Copia(Guardado.Linhas)
        End SyncLock
        Return 0
    End Function

    Private Function Copia() As DocumentoComercial
        Dim Nova As New DocumentoComercial
        Nova.Linhas.Itens.AddRange(Linhas.Itens.Select(Function(l) l.Copia()))
        Nova.Cab = Cab.Copia(Nova.Linhas)
        Return Nova
    End Function

    Private Shared Function Chave(ByVal TipoDocumento As String, ByVal Serie As String, ByVal Ano As Integer, ByVal Numero As Integer) As String
        Return TipoDocumento & "/" & Trim(Serie) & "/" & Ano & "/" & Numero
    End Function

    Private Function Erro(ByVal Mensagem As String) As Integer
        UltimaMensagem = Mensagem
        AllLogFileMessages &= Mensagem & vbNewLine
        Return 1
    End Function
End Class
