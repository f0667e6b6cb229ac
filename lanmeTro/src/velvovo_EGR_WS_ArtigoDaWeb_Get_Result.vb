' A plain result record of auto-properties with no logic, carrying an item's code, name, stock
' figures, classification codes and three price tiers, each tier held as a ComIva and a SemIva
' Decimal.
Imports System

Partial Public Class velvovo_EGR_WS_ArtigoDaWeb_Get_Result
    Public Property Codigo As String
    Public Property Nome As String
    Public Property Iva As Short
    Public Property StockDisponivel As Decimal
    Public Property EncomendaMinima As Decimal
    Public Property Grupo As String
    Public Property Familia As String
    Public Property SubFamilia As String
    Public Property UnidadeBase As String
    Public Property UltPrCompra As Decimal
    ''' <summary>
    ''' Nothing here links the ComIva value to its SemIva partner or to Iva, so the two can disagree
    ''' unless whoever fills them keeps them consistent.
    ''' </summary>
    Public Property Pvp1ComIva As Decimal
    Public Property Pvp1SemIva As Decimal
    Public Property Pvp2ComIva As Decimal
    Public Property Pvp2SemIva As Decimal
    Public Property Pvp3ComIva As Decimal
    Public Property Pvp3SemIva As Decimal
    Public Property Observacoes As String
    Public Property BlocoNotas As String
    Public Property DescricaoRTF As String

End Class
