Imports System.ServiceModel

''' <summary>
''' Hosts lannoTia.NextApi with the endpoint and settings of App.config, until the process is
''' stopped.
''' </summary>
Module Program
    Sub Main()
        Dim Host As New ServiceHost(GetType(lannoTia.NextApi))
        Host.Open()
        For Each Endpoint In Host.Description.Endpoints
            Console.WriteLine("NextApi: " & Endpoint.Address.Uri.ToString())
        Next
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
