''' <summary>
''' Holds three String properties, Codigo, Nome and Grupo, with no logic.
''' </summary>
Public Class velvovo_EGR_WS_FamiliasPaginados_Get_Result
    Public Property Codigo As String
    Public Property Nome As String
    Public Property Grupo As String
End Class
