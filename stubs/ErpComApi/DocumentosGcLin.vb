' Stand-in for the ERP's COM API (DocumentosGcLin): one line of a commercial document.

''' <summary>
''' A document line; its discount, value and VAT follow from quantity, price and rates.
''' </summary>
<ProgId("SAGE1GCOAPI10.DocumentosGcLin")>
Public Class DocumentosGcLin
    Public Property TipoDeLinha As Integer
    Public Property Artigo As String
    Public Property Armazem As String
    Public Property Descricao As String
    Public Property PrecoUnitario As Double
    Public Property TaxaDesconto As Double
    Public Property Desconto As String
    Public Property Quantidade As Double
    Public Property QuantidadeOrigem As Double
    Public Property NumeroDaLinha As Integer
    Public Property TaxaIva As Double

    Public ReadOnly Property ValorDescontoLinha As Double
        Get
            Return Quantidade * PrecoUnitario * TaxaDesconto / 100
        End Get
    End Property

    Public ReadOnly Property Valor As Double
        Get
            Return Quantidade * PrecoUnitario - ValorDescontoLinha
        End Get
    End Property

    Public ReadOnly Property IvaLinhas As Double
        Get
            Return Valor * TaxaIva / 100
        End Get
    End Property

    Friend Function Copia() As DocumentosGcLin
        Return DirectCast(MemberwiseClone(), DocumentosGcLin)
    End Function
End Class

''' <summary>
''' The lines of a document, indexed from 1 to Count.
''' </summary>
Public Class LinhasDocumento
    Friend ReadOnly Itens As New List(Of DocumentosGcLin)

    Default Public ReadOnly Property Item(ByVal Indice As Integer) As DocumentosGcLin
        Get
            Return Itens(Indice - 1)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return Itens.Count
        End Get
    End Property
End Class
