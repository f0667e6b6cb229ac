''' <summary>
''' Holds a flat record of values as mutable auto-implemented properties with no logic or
''' validation, so unset properties keep the language defaults: Nothing for strings and nullable
''' dates, and zero for numbers.
''' </summary>
Public Class DOCGCLIN
    Public Property TPDOCUM As String
    Public Property NNUMDOC As Integer
    Public Property NUMLINHA As Short
    Public Property TPLINHA As Short
    Public Property ARTIGO As String
    Public Property DESCR As String
    ''' <summary>
    ''' PRUNIT, ENCARGOS and QUANT are Double, while most other numeric properties are Decimal. In
    ''' VB, an expression mixing Decimal with Double widens to Double, so a product such as PRUNIT
    ''' times FACTOR comes out as Double and needs CDec before it is stored in a Decimal property.
    ''' </summary>
    Public Property PRUNIT As Double
    Public Property ENCARGOS As Double
    Public Property QUANT As Double
    Public Property VALOR As Decimal
    Public Property TXDESC As Decimal
    Public Property DESCONTO As String
    Public Property IVA As Decimal
    Public Property SERIE As String
    Public Property VLMOVORI As Decimal
    Public Property QTDORIG As Decimal
    Public Property ANO As Short
    Public Property RUBRICA As String
    Public Property VLMOVSTK As Decimal
    Public Property DESCVAL As Decimal
    Public Property MOVSTC As Short
    Public Property SECTOR As String
    Public Property ARMAZEM As String
    ''' <summary>
    ''' This is nullable, so an unset date stays Nothing rather than Date.MinValue. Check HasValue
    ''' or use GetValueOrDefault before formatting it or doing date arithmetic.
    ''' </summary>
    Public Property DATA As Date?
    Public Property ORANO As Short
    Public Property ORDOC As String
    Public Property ORSERIE As String
    Public Property ORNUM As Integer
    Public Property ORLIN As Short
    Public Property UNIDADE As String
    Public Property FACTOR As Decimal
    Public Property LINANU As Short
    Public Property TPOPER As Short
    Public Property DESCVO As Decimal
    Public Property VALORO As Decimal
    Public Property FORMUL As Short
    Public Property CODLOT As String
    Public Property ORDENACA As Short
    Public Property LINHAREL As Short
    Public Property DESCRRTF As String
    Public Property ORDGER As Short
    Public Property IMPRIME As Short
    Public Property IDLINDOC As Integer
    Public Property OPERNEW As String
    ''' <summary>
    ''' The date and the time are held apart here. DATENEW is a nullable Date and HOURNEW is free
    ''' text, so nothing keeps the two in step, and joining them means parsing the string.
    ''' </summary>
    Public Property DATENEW As Date?
    Public Property HOURNEW As String
    Public Property PROCNEW As Short
    Public Property OPERUPD As String
    Public Property DATEUPD As Date?
    Public Property HOURUPD As String
    Public Property PROCUPD As Short
    Public Property SIGNATUR As String
    Public Property INCOER As Short
    Public Property ARTIGEAN As String
    Public Property QTDRES As Decimal
    Public Property QTDRESOR As Decimal
    Public Property RESERVA_OBRA As String
    Public Property VALOR_SAIDA_STOCK As Decimal
    Public Property VALOR_RETENCAO As Decimal
    Public Property TAXA_RETENCAO As Decimal
    Public Property CATEGORIA_RETENCAO As Short
    Public Property MOVIMENTA_SO_VALOR As Short
    Public Property VENDEDOR As String
    ''' <summary>
    ''' This is a Double, whereas N_VALOR_LINHA_INTRODUZIDO is a Decimal, so the same
    ''' Double-to-Decimal conversion rule applies when one is derived from the other.
    ''' </summary>
    Public Property N_PRECO_LINHA_INTRODUZIDO As Double
    Public Property N_VALOR_LINHA_INTRODUZIDO As Decimal
    Public Property N_TIPO_IVA As Short
    Public Property N_IVA_LINHA As Decimal
    Public Property N_VALOR_TOTAL_DESCONTO As Decimal
    Public Property SERIE_ORIGINAL As String
    Public Property NUMERO_ORIGINAL As Integer
    Public Property IMPOSTO_ALCOOL As Decimal
    Public Property ECOREEE As Decimal
    Public Property ECOEMBAL As Decimal
    Public Property ECOPILHA As Decimal
    Public Property ECOPNEU As Decimal
    Public Property ECOOUTRO As Decimal
    Public Property VLINTROR As Decimal
    Public Property VLIVAOR As Decimal
    Public Property VLTOTDESCOR As Decimal
    Public Property LINHAARRED As Short
    Public Property MOTIVOISENCAOSAFT As String
    ''' <summary>
    ''' This is a Decimal while QUANT is a Double, so comparing or subtracting the two widens to
    ''' Double and can carry binary rounding error.
    ''' </summary>
    Public Property QUANTIDADE_RETIFICADA As Decimal
    Public Property LINHA_RETIFICADA As Short
    Public Property NUMERO_AUTORIZACAO As String
    Public Property VERSAOCATALOGOS As String
    Public Property CCUSTO As String
    Public Property PROCESSO_ITEM As String
    Public Property PROJETO As String

End Class
