''' <summary>
''' Holds a string CODIGO with ten string properties CL01 through CL10, with no validation or logic;
''' each property starts as Nothing.
''' </summary>
Public Class CLART
    Public Property CODIGO As String
    Public Property CL01 As String
    Public Property CL02 As String
    Public Property CL03 As String
    Public Property CL04 As String
    Public Property CL05 As String
    Public Property CL06 As String
    Public Property CL07 As String
    Public Property CL08 As String
    Public Property CL09 As String
    Public Property CL10 As String
End Class
