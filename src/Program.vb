Imports System.ServiceModel.Web

''' <summary>
''' The start: hosts Service1 at the base address from the settings and serves until stopped.
''' </summary>
Module Program
    Sub Main()
        Dim Host As New WebServiceHost(GetType(Service1), New Uri(My.Settings.BaseAddress))
        Host.Open()
        Console.WriteLine("{0} listening at {1}", ApplicationName, My.Settings.BaseAddress)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
