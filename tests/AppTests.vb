' Runs the app in the plug-in stand-in's loop, as a user would, and reads the pages it prints.
Public Class AppTests

    Private Shared Function Run(input As String) As String()
        Dim output As New StringWriter()
        Silverlight.Host.Run(GetType(SilverlightRestaurantes.App).Assembly, New StringReader(input), output)
        Return output.ToString().Split("> ")
    End Function

    <Fact>
    Public Sub StartsWithoutServiceAndReportsTheFailedCall()
        Dim page = Run("")(0)
        Assert.StartsWith("throw new Error(""Unhandled Error in Silverlight Application ", page)
        Assert.EndsWith("Nome: " & vbLf & "Local: " & vbLf & "País: " & vbLf & "Preço: " & vbLf, page)
    End Sub

End Class
