' Stand-in for the ERP's COM API: the header of a commercial document (DocumentoComercial.Cab).

''' <summary>
''' Header fields as the caller sets them; the totals follow the document's lines and the header
''' discount rate DescontoCabecalho.
''' </summary>
Public Class DocumentoComercialCab
    Private mLinhas As LinhasDocumento

    Public Sub New(ByVal Linhas As LinhasDocumento)
        mLinhas = Linhas
    End Sub

    Public Property TipoDocumento As String
    Public Property Serie As String
    Public Property Ano As Integer
    Public Property NossoNoDocumento As Integer
    Public Property Terceiro As String
    Public Property Sector As String
    Public Property Data As String
    Public Property DescontoCabecalho As Double
    Public Property IVAIncluido As Integer
    Public Property Liquidado As Integer
    Public Property NumeroViasEmitidas As Integer
    Public Property Observacoes As String
    Public Property Processo As String
    Public Property RegimeIva As String
    Public Property Matricula As String
    Public Property CodigoPostalDescarga As String
    Public Property MoradaDescarga As String
    Public Property LocalDescarga As String
    Public Property PaisDescarga As String
    Public Property DataDescarga As String
    Public Property OndeCobrar As String
    Public Property OndeEntregarDoc As String
    Public Property OndeEnviarDoc As String

    Public ReadOnly Property TotalMercadoria As Double
        Get
            Return mLinhas.Itens.Sum(Function(l) l.Quantidade * l.PrecoUnitario)
        End Get
    End Property

    Public ReadOnly Property DescontoLinhas As Double
        Get
            Return mLinhas.Itens.Sum(Function(l) l.ValorDescontoLinha)
        End Get
    End Property

    Public ReadOnly Property DescontoCabValor As Double
        Get
            Return mLinhas.Itens.Sum(Function(l) l.Valor) * DescontoCabecalho / 100
        End Get
    End Property

    Public ReadOnly Property TotalIva As Double
        Get
            Return mLinhas.Itens.Sum(Function(l) l.IvaLinhas) * (1 - DescontoCabecalho / 100)
        End Get
    End Property

    Public ReadOnly Property TotalOutros As Double
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property TotalDocumento As Double
        Get
            Return TotalMercadoria - DescontoLinhas - DescontoCabValor + TotalIva
        End Get
    End Property

    Friend Function Copia(ByVal Linhas As LinhasDocumento) As DocumentoComercialCab
        Dim Nova As DocumentoComercialCab = DirectCast(MemberwiseClone(), DocumentoComercialCab)
        Nova.mLinhas = Linhas
        Return Nova
    End Function
End Class
