''' <summary>
''' Holds one record's values as public auto-implemented properties with no constructor, validation
''' or behavior, so callers may set any property in any order and nothing ties one property's value
''' to another's. On a new instance, numeric and Short properties start at zero, Boolean ones at
''' False, and String and Byte() ones at Nothing. The Date? properties also start at Nothing, so a
''' missing date can be told apart from a real one. N_CAMBIO alone is Double, so unlike the Decimal
''' amounts it carries binary floating-point rounding, and Equals keeps default reference
''' comparison.
''' </summary>
Public Class DOCGCCAB

    Public Property TPDOC As String
    Public Property NNUMDOC As Integer
    Public Property VNUMDOC As String
    Public Property DATA As Date?
    Public Property SERIE As String
    Public Property TERCEIRO As String
    Public Property VENDEDOR As String
    Public Property RGIVA As String
    Public Property MOEDA As String
    Public Property TOTDOCMB As Decimal
    Public Property IVAINC As Short
    Public Property DESCCAB As Decimal
    Public Property DESCPP As String
    Public Property TOTDCPT As Decimal
    Public Property VLDESCPG As Decimal
    Public Property DIARIO As String
    Public Property NUMDIA As Integer
    Public Property TOTDOC As Decimal
    Public Property TOTMERC As Decimal
    Public Property TOTIVA1 As Decimal
    Public Property TOTIVA2 As Decimal
    Public Property TOTIVA3 As Decimal
    Public Property TOTIVA4 As Decimal
    Public Property TOTCOMI As Decimal
    Public Property TOTOUTRO As Decimal
    Public Property PRAZOPGT As String
    Public Property MODOPGT As String
    Public Property EXPEDIR As String
    Public Property ONDEENV As String
    Public Property ONDEENTR As String
    Public Property NUMRECIB As Integer
    Public Property LIGCT As Short
    Public Property LIGST As Short
    Public Property LIGCC As Short
    Public Property NVIAS As Short
    Public Property CONVERT As Short
    Public Property ANO As Short
    Public Property JALIQ As Short
    Public Property TPTERC As Short
    Public Property BASE1 As Decimal
    Public Property BASE2 As Decimal
    Public Property BASE3 As Decimal
    Public Property BASE4 As Decimal
    Public Property COMVEND As Decimal
    Public Property NCONTRIB As String
    Public Property DTCARGA As Date?
    Public Property DESCABVL As Decimal
    Public Property DESCLIN As Decimal
    Public Property TOTLINDO As Decimal
    Public Property TOTDSPAD As Decimal
    Public Property TOTADIAM As Decimal
    Public Property TDEXDOC As Decimal
    Public Property TCEXDOC As Decimal
    Public Property ARREDDOC As Decimal
    Public Property ARREDIVA As Decimal
    Public Property OBSERV As String
    Public Property SECTOR As String
    Public Property GESCNT As String
    Public Property DTVENC As Date?
    Public Property PESOTOT As Decimal
    Public Property VOLTOT As Decimal
    Public Property LOCALCG As String
    Public Property LOCALDSG As String
    Public Property TRANSP As String
    Public Property MEIOTRP As String
    Public Property AREAG As Short
    Public Property TPOPER As Short
    Public Property NATCONTA As Short
    Public Property TPFSTC As Short
    Public Property MOVSTC As Short
    Public Property COMISS As Short
    Public Property SINALCT As Short
    Public Property BOMPAG As Short
    Public Property HORA As String
    Public Property APROVADO As Short
    Public Property DATAAPRO As Date?
    Public Property RESPAPRO As String
    Public Property ACREDITO As Short
    Public Property MBORI As Decimal
    Public Property DESVLORI As Decimal
    Public Property DESLNORI As Decimal
    Public Property DCPTORI As Decimal
    Public Property DOCORI As Decimal
    Public Property MERCORI As Decimal
    Public Property IVA1ORI As Decimal
    Public Property IVA2ORI As Decimal
    Public Property IVA3ORI As Decimal
    Public Property IVA4ORI As Decimal
    Public Property COMISORI As Decimal
    Public Property OUTROORI As Decimal
    Public Property BASE1ORI As Decimal
    Public Property BASE2ORI As Decimal
    Public Property BASE3ORI As Decimal
    Public Property BASE4ORI As Decimal
    Public Property COMVORI As Decimal
    Public Property LIDOCORI As Decimal
    Public Property DESPORI As Decimal
    Public Property ADIORI As Decimal
    Public Property DEXORI As Decimal
    Public Property CEXORI As Decimal
    Public Property ARDOCORI As Decimal
    Public Property ARIVAORI As Decimal
    Public Property PESOORI As Decimal
    Public Property VOLORI As Decimal
    Public Property PROCESSO As String
    Public Property INTEGRAC As String
    Public Property DESCVAL As Decimal
    Public Property DESCVALT As Decimal
    Public Property BDDEL As Boolean
    Public Property BDSUMCC As Boolean
    Public Property BDSUMST As Boolean
    Public Property EAN As String
    Public Property TPPRECO As Short
    Public Property HORADES As String
    Public Property DATADES As Date?
    Public Property PESOLIQ As Decimal
    Public Property MATRICUL As String
    Public Property ECOREEE As Decimal
    Public Property ECOEMBAL As Decimal
    Public Property ECOPILHA As Decimal
    Public Property ECOPNEU As Decimal
    Public Property ECOOUTRO As Decimal
    Public Property OPERNEW As String
    Public Property DATENEW As Date?
    Public Property HOURNEW As String
    Public Property PROCNEW As Short
    Public Property OPERUPD As String
    Public Property DATEUPD As Date?
    Public Property HOURUPD As String
    Public Property PROCUPD As Short
    Public Property SIGNATUR As String
    Public Property INCOER As Short
    Public Property ONDCOBR As String
    Public Property PELIQORI As Decimal
    Public Property OBRA As String
    Public Property TERCIRRE As Short
    Public Property TOTAL_AGRAVAMENTOS As Decimal
    Public Property TOTAL_DEDUCOES As Decimal
    Public Property DATALANC As Date?
    Public Property DESCONTO_FINANCEIRO As Decimal
    Public Property TOTAL_RETENCAO As Decimal
    Public Property SAIDAS_VALOR_PCM As Short
    Public Property DOCREFNUMBER_ORIGINAL As String
    Public Property DOCREFNUMBERCODE_ORIGINAL As Short
    Public Property N_CAMBIO As Double
    Public Property SYSTEMENTRYDATE As String
    Public Property HASH As String
    Public Property DBTS As Byte()
    Public Property LOG As String
    Public Property HASHCONTROL As String
    Public Property HASHVARS As String
    Public Property MOTIVO_ANULACAO As String
    Public Property SERIE_ORIGINAL As String
    Public Property NUMERO_ORIGINAL As Integer
    Public Property REGIME_NOVO As String
    Public Property IMPOSTO_ALCOOL As Decimal
    Public Property VERSAO As Short
    Public Property FEGLNEMPRESA As String
    Public Property TPDSAFT As Short
    Public Property HASHCERTIFICATE As Short
    Public Property HASHSIGN As String
    Public Property INVOICENO As String
    Public Property MANUAL_EXTERNAL_SERIE As String
    Public Property MANUAL_EXTERNAL_INVOICENO As String
    Public Property FEIDDEPTERCEIRO As String
    Public Property FETPDOCOUTRO As String
    Public Property MATRICULREBOQ As String
    Public Property SUJEITO_FATURASIMPLIFICADA As Short
    Public Property REFERENCE As String
    Public Property REASON As String
    Public Property SAFTDOCSTATE As Short
    Public Property SAFTEXPORTFILENAME As String
    Public Property ATDOCCODEID As String
    Public Property ATRETURNCODETYPE As Short
    Public Property ATRETURNERROR As String
    Public Property MORADADSG As String
    Public Property CDPOSTDSG As String
    Public Property PAISDSG As String
    Public Property IGNORE_ORIGINALS As Short
    Public Property BASE1ADIANTAMENTO As Decimal
    Public Property BASE2ADIANTAMENTO As Decimal
    Public Property BASE3ADIANTAMENTO As Decimal
    Public Property BASE4ADIANTAMENTO As Decimal
    Public Property IVA1ADIANTAMENTO As Decimal
    Public Property IVA2ADIANTAMENTO As Decimal
    Public Property IVA3ADIANTAMENTO As Decimal
    Public Property IVA4ADIANTAMENTO As Decimal
    Public Property REGIME_IVA_CAIXA As Short
    Public Property SUBMISSIONDATE As Date?
    Public Property SUBMISSIONUSER As String
    Public Property SUBMISSIONSTATE As Short
    Public Property RECTIFICADO As Short
    Public Property ANEXO_40 As Short
    Public Property ANEXO_41 As Short
    Public Property PAIS As String
    Public Property ORI_ADIANTAMENTO As Short
    Public Property DH_ENV_CLI As String
    Public Property DH_REC_CLI As String
    Public Property DH_ENV_AT As String
    Public Property DH_REC_AT As String
    Public Property AT_DOC_STATUS As Short
    Public Property NVIAS_EDI As Short
    Public Property NVIAS_FES As Short
    Public Property NUMERO_AUTORIZACAO As String
    Public Property INVOICESTATUSDATE As String
    Public Property DTPRESTACAO As String
    Public Property ANODPIVA As Short
    Public Property MESDPIVA As Short
    Public Property TXIVA1 As Decimal
    Public Property TXIVA2 As Decimal
    Public Property TXIVA3 As Decimal
    Public Property TXIVA4 As Decimal
    Public Property CABIMENTO_EDI As String
    Public Property CONTRATO_EDI As String
    Public Property COMPROMISSO_EDI As String
    Public Property PROJETO As String
    Public Property ATCUD As String
    Public Property QRCODETEXT As String
    Public Property CIUSPT_CODE As Short
    Public Property CIUSPT_ERROR As String
    Public Property CIUSPT_DESCRIPTION As String
    Public Property CIUSPT_ISFINAL As Short
    Public Property CIUSPT_STATUSDATE As String
    Public Property ENTIDADECIUSPT As Short
    Public Property STATUSAT As Short
End Class
