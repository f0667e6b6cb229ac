Option Strict On
Option Explicit On
Imports System
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class CLIENTES
#Region "Primitive Properties"

    Public Property CODIGO As String
    Public Property NUMERO As Integer
    Public Property NOME As String
    Public Property CONTACTO As String
    Public Property MORADA As String
    Public Property LOCAL As String
    Public Property CDPOSTAL As String
    Public Property TELEF As String
    Public Property FAX As String
    Public Property TELEX As String
    Public Property NIB As String
    Public Property BANCO As String
    Public Property BALCAO As String
    Public Property TPPRECO As Short
    Public Property REGIVA As String
    Public Property DESCCAB As Decimal
    Public Property REGVCT As String
    Public Property MODOPGT As String
    Public Property VENDEDOR As String
    Public Property EXPEDIR As String
    Public Property PLAFOND As Decimal
    Public Property CNVENDAS As String
    Public Property BLNOTAS As String
    Public Property NCONTRIB As String
    Public Property MOEDA As String
    Public Property ZONAGEO As String
    Public Property OBSERV As String
    Public Property TIPOA As String
    Public Property TIPOB As String
    Public Property PAIS As String
    Public Property AJUSTPGT As String
    Public Property SUFCT As String
    Public Property PASSIVO As Short
    Public Property DESCCOMP As String
    Public Property CONTGER As String
    Public Property CONTCOME As String
    Public Property CONTFIN As String
    Public Property IDIOMA As String
    Public Property CAE As String
    Public Property FACTORIN As String
    Public Property GESCNT As String
    Public Property DATACRI As Nullable(Of Date)
    Public Property TPCRED As Short
    Public Property INCIDENT As Short
    Public Property INCRELEV As Short
    Public Property VLDTINI As Nullable(Of Date)
    Public Property VLDTFIM As Nullable(Of Date)
    Public Property VLRESP As String
    Public Property ENTCONS As String
    Public Property LIVRE As Short
    Public Property TELGER As String
    Public Property TELCOM As String
    Public Property TELFIN As String
    Public Property NDIAAVVE As Short
    Public Property EMAIL As String
    Public Property FACTRES As Short
    Public Property BASEM As Short
    Public Property VLTOTREG As Decimal
    Public Property TOTTEMPO As Short
    Public Property AUTESP As Short
    Public Property MAXDOC As Decimal
    Public Property IMR As Decimal
    Public Property DESCPGT As String
    Public Property EMITAV As Short
    Public Property SUJPROV As Short
    Public Property RAT As String
    Public Property CONS As String
    Public Property MEIOE As Short
    Public Property MORENT As String
    Public Property MORDOC As String
    Public Property IMRTRF As Decimal
    Public Property VTRTRF As Decimal
    Public Property TOTENC As Decimal
    Public Property TOTENCAP As Decimal
    Public Property CTRLDT As Short
    Public Property DIASTOL As Short
    Public Property CTRLPLF As Short
    Public Property TOTGR As Decimal
    Public Property TOTPEND As Decimal
    Public Property INACTIVO As Short
    Public Property TOTFOLOB As Decimal
    Public Property CODEDI As String
    Public Property ALTMOR As Short
    Public Property MORDESC As Short
    Public Property SITIO As String
    Public Property IVAINC As Short
    Public Property TPPRE As Short
    Public Property ALTORC As Short
    Public Property ENVFELEC As Short
    Public Property CODEAN As String
    Public Property CODGLN As String
    Public Property IDELECTR As String
    Public Property FETPREG As String
    Public Property MORADA2 As String
    Public Property GRUPO_EMPRESA As String
    Public Property OBS2 As String
    Public Property MORCOB As String
    Public Property CODIGO_INTERNO As String
    Public Property TIPO_SUJEITO As Short
    Public Property DBTS As Byte()
    Public Property TIPO_RELACAO As Short
    Public Property NOME2 As String
    Public Property FECOMPMAXNUMDOC As Short
    Public Property ALTMORGT As Short
    Public Property SUJEITO_FATURASIMPLIFICADA As Short
    Public Property FACTURA_ELECTRONICA As Short
    Public Property CLIENTE_GLOBAL As Short
    Public Property REGIME_IVA_CAIXA As Short
    Public Property IBAN As String
    Public Property BIC As String
    Public Property POTENCIAL_CLIENTE As Short
    Public Property FORMA_ENVIO As Short
    Public Property EMAIL_ENVIO_DOCUMENTOS As String
    Public Property ISENTOECOTAXAS As Short
    Public Property ENVIOEMAIL As Short
    Public Property NUMERO_AUTORIZACAO As String
    Public Property RGPD_CONSENTIMENTO_TRAT_DADOS As Short
    Public Property ESQUECIMENTO As Short
    Public Property CONSENTIMENTO_DATA_HORA As Nullable(Of Date)
    Public Property CONSENTIMENTO_UTILIZADOR As String
    Public Property ESQUECIMENTO_DATA_HORA As Nullable(Of Date)
    Public Property ESQUECIMENTO_UTILIZADOR As String
    Public Property RGPD_ESTADO As Short
    Public Property ALTMORENC As Short
    Public Property ALTMORGR As Short
    Public Property EDI_NOMENCLATURA As String
    Public Property ENTIDADECIUSPT As Short
    Public Property EMAIL_CC_ENVIO_DOCUMENTOS As String
    Public Property EMAIL_BCC_ENVIO_DOCUMENTOS As String

#End Region
End Class
