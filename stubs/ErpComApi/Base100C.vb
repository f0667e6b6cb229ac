' Stand-in for the ERP's COM API (Base100C): the session object. The ERP is a whole
' host program and is not rebuilt; this only lets the service's code run.

Imports System.Xml.Linq

''' <summary>
''' Starts a session when a company and a login are given. A refusal is written, as the API does,
''' to Sage1GCOApi.xml in PercLOG, with an ERRO element holding NUM and MSG.
''' </summary>
<ProgId("SAGE1GCOAPI10.Base100C")>
Public Class Base100C
    Public Property PercLOG As String = ""
    Public Property PercIni As String = ""
    Public Property Empresa As String = ""
    Public Property Login As String = ""
    Public Property Password As String = ""

    Public Function Iniciar() As Integer
        Dim Mensagem As String = ""
        If String.IsNullOrEmpty(Empresa) Then
            Mensagem = "Empresa não indicada"
        ElseIf String.IsNullOrEmpty(Login) Then
            Mensagem = "Utilizador não indicado"
        Else
            Return 0
        End If
        Dim Diagnostico As New XDocument(New XElement("DIAGNOSTICO",
                                             New XElement("ERRO", New XElement("NUM", 1), New XElement("MSG", Mensagem))))
        Diagnostico.Save(PercLOG + "Sage1GCOApi.xml")
        Return 1
    End Function

    Public Function Terminar() As Integer
        Return 0
    End Function
End Class
