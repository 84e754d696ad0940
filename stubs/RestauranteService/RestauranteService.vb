' A stand-in for the WCF service RestauranteService, which is not in this repository: it answers
' the basicHttpBinding (SOAP 1.1) call GetRestaurantes at the endpoint address of
' ServiceReferences.ClientConfig with the restaurants of a data file, one a line:
' Nome;Local;Pais;Preco.

Public Module Service

    Sub Main(args As String())
        Console.WriteLine("Listening on " & Start(args(0)).Prefixes.First())
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Public Function Start(dataFile As String) As HttpListener
        Dim listener As New HttpListener()
        listener.Prefixes.Add(XDocument.Load(Path.Combine(AppContext.BaseDirectory, "ServiceReferences.ClientConfig"))...<endpoint>.@address & "/")
        listener.Start()
        Task.Run(Sub()
                     Do
                         Answer(listener.GetContext().Response, dataFile)
                     Loop
                 End Sub)
        Return listener
    End Function

    ' The data file is read on each call.
    Private Sub Answer(response As HttpListenerResponse, dataFile As String)
        Dim restaurantes = File.ReadAllLines(dataFile).Select(Function(line) line.Split(";"c)).Select(
            Function(f) New Restaurante With {.Nome = f(0), .Local = f(1), .Pais = f(2), .Preco = Val(f(3))}).ToList()
        response.ContentType = "text/xml; charset=utf-8"
        Using w = XmlWriter.Create(response.OutputStream)
            w.WriteStartElement("s", "Envelope", "http://schemas.xmlsoap.org/soap/envelope/")
            w.WriteStartElement("s", "Body", "http://schemas.xmlsoap.org/soap/envelope/")
            w.WriteStartElement("GetRestaurantesResponse", "http://tempuri.org/")
            Dim serializer As New DataContractSerializer(restaurantes.GetType(), "GetRestaurantesResult", "http://tempuri.org/")
            serializer.WriteObject(w, restaurantes)
        End Using
        response.Close()
    End Sub

End Module

<DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/SilverlightRestaurantes.Web")>
Public Class Restaurante
    <DataMember> Public Property Nome As String
    <DataMember> Public Property Local As String
    <DataMember> Public Property Pais As String
    <DataMember> Public Property Preco As Double
End Class
