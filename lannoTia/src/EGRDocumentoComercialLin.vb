' Holds one entry of the Lns list in EGRDocumentoComercial as a data contract. Each public
' property wraps a private field and has no logic of its own, and serializers read and write
' values through those accessors. The amounts, rates and totals are stored exactly as they are
' set. None is computed from another, so whoever fills a line must keep them consistent.
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization

<DataContract()>
Public Class EGRDocumentoComercialLin
    Private _Artigo As String
    ''' <summary>
    ''' StringLength(15) only declares a limit for DataAnnotations validators to check. The setter
    ''' accepts strings of any length, and Nothing too.
    ''' </summary>
    <DataMember()>
    <StringLength(15)>
    Public Property Artigo() As String
        Get
            Return _Artigo
        End Get
        Set(value As String)
            _Artigo = value
        End Set
    End Property

    Private _ArtigoDescricao As String
    <DataMember()>
    <StringLength(80)>
    Public Property ArtigoDescricao() As String
        Get
            Return _ArtigoDescricao
        End Get
        Set(value As String)
            _ArtigoDescricao = value
        End Set
    End Property

    Private _Armazem As String
    <DataMember()>
    <StringLength(6)>
    Public Property Armazem() As String
        Get
            Return _Armazem
        End Get
        Set(value As String)
            _Armazem = value
        End Set
    End Property

    Private _Linha As Integer
    ''' <summary>
    ''' Linha is an Integer, so a line that is never assigned reads as 0 rather than Nothing.
    ''' </summary>
    <DataMember()>
    Public Property Linha() As Integer
        Get
            Return _Linha
        End Get
        Set(value As Integer)
            _Linha = value
        End Set
    End Property

    Private _Quantidade As Double
    ''' <summary>
    ''' Double is binary floating point, so quantities and prices such as 0.1 are held
    ''' approximately, and summing many lines can drift from decimal results.
    ''' </summary>
    <DataMember()>
    Public Property Quantidade() As Double
        Get
            Return _Quantidade
        End Get
        Set(value As Double)
            _Quantidade = value
        End Set
    End Property

    Private _PrecoUnitario As Double
    <DataMember()>
    Public Property PrecoUnitario() As Double
        Get
            Return _PrecoUnitario
        End Get
        Set(value As Double)
            _PrecoUnitario = value
        End Set
    End Property

    Private _PrecoUnitarioComDesconto As Double
    <DataMember()>
    Public Property PrecoUnitarioComDesconto() As Double
        Get
            Return _PrecoUnitarioComDesconto
        End Get
        Set(value As Double)
            _PrecoUnitarioComDesconto = value
        End Set
    End Property

    Private _TaxaIva As Double
    <DataMember()>
    Public Property TaxaIva() As Double
        Get
            Return _TaxaIva
        End Get
        Set(value As Double)
            _TaxaIva = value
        End Set
    End Property

    Private _TotalComDesconto As Double
    ''' <summary>
    ''' Setting Quantidade or PrecoUnitario never updates TotalComDesconto, TotalSemDesconto or
    ''' ValorDesconto. Each total must be written explicitly.
    ''' </summary>
    <DataMember()>
    Public Property TotalComDesconto() As Double
        Get
            Return _TotalComDesconto
        End Get
        Set(value As Double)
            _TotalComDesconto = value
        End Set
    End Property

    Private _TotalSemDesconto As Double
    <DataMember()>
    Public Property TotalSemDesconto() As Double
        Get
            Return _TotalSemDesconto
        End Get
        Set(value As Double)
            _TotalSemDesconto = value
        End Set
    End Property

    Private _ValorDesconto As Double
    <DataMember()>
    Public Property ValorDesconto() As Double
        Get
            Return _ValorDesconto
        End Get
        Set(value As Double)
            _ValorDesconto = value
        End Set
    End Property

    Private _TaxaDesconto As Double
    <DataMember()>
    Public Property TaxaDesconto() As Double
        Get
            Return _TaxaDesconto
        End Get
        Set(value As Double)
            _TaxaDesconto = value
        End Set
    End Property

    Private _ComposicaoDesconto As String
    ''' <summary>
    ''' The 12-character limit is likewise advisory until a validator runs.
    ''' </summary>
    <DataMember()>
    <StringLength(12)>
    Public Property ComposicaoDesconto() As String
        Get
            Return _ComposicaoDesconto
        End Get
        Set(value As String)
            _ComposicaoDesconto = value
        End Set
    End Property

    Private _ValorIva As Double
    ''' <summary>
    ''' ValorIva is not derived from TaxaIva. A change to one leaves the other untouched.
    ''' </summary>
    <DataMember()>
    Public Property ValorIva() As Double
        Get
            Return _ValorIva
        End Get
        Set(value As Double)
            _ValorIva = value
        End Set
    End Property

End Class
