' Runs the app in the plug-in stand-in's loop, as a user would, and reads the pages it prints.
Public Class AppTests

    Private Shared Function Run(input As String) As String()
        Dim output As New StringWriter()
        Silverlight.Host.Run(GetType(SilverlightRestaurantes.App).Assembly, New StringReader(input), output)
        ' The host writes "> " after each page, so element 0 is the first page and element k is
        ' the page after the k-th input line.
        Return output.ToString().Split("> ")
    End Function

    <Fact>
    Public Sub StartsWithoutServiceAndReportsTheFailedCall()
        Dim page = Run("")(0)
        ' With no service listening, the failed call's report is written ahead of the page's text.
        Dim report = page.Split(vbLf)(0)
        Assert.StartsWith("throw new Error(""Unhandled Error in Silverlight Application ", report)
        Assert.EndsWith(""");", report)
        ' Index 17 is just past the opening quote of the throw statement, and the length less 20
        ' leaves off the closing quote, parenthesis and semicolon, so only the message inside the
        ' quotes is checked for a double quote.
        Assert.DoesNotContain("""", report.Substring(17, report.Length - 20))
        Assert.EndsWith("Nome: " & vbLf & "Local: " & vbLf & "País: " & vbLf & "Preço: " & vbLf, page)
    End Sub

    <Fact>
    Public Sub ListsRestaurantesAndShowsTheChosenOne()
        Dim data = Path.GetTempFileName()
        File.WriteAllLines(data, {"Cantina do Mar;Lisboa;Portugal;32.5", "Sakura;Tóquio;Japão;48"})
        Dim service = RestauranteService.Start(data)
        Try
            ' Selects item 2, then item 1, then clears the selection; page 3 follows the clearing.
            Dim pages = Run("2" & vbLf & "1" & vbLf & "0")
            Assert.StartsWith("  1. Cantina do Mar" & vbLf & "  2. Sakura" & vbLf & "Nome: " & vbLf, pages(0))
            Assert.Contains("* 2. Sakura" & vbLf & "Nome: Sakura" & vbLf & "Local: Tóquio" & vbLf & "País: Japão" & vbLf & "Preço: 48", pages(1))
            Assert.Contains("* 1. Cantina do Mar" & vbLf & "  2. Sakura" & vbLf & "Nome: Cantina do Mar" & vbLf & "Local: Lisboa" & vbLf & "País: Portugal" & vbLf & "Preço: 32.5", pages(2))
            Assert.EndsWith("  2. Sakura" & vbLf & "Nome: " & vbLf & "Local: " & vbLf & "País: " & vbLf & "Preço: " & vbLf, pages(3))
        Finally
            service.Close()
            File.Delete(data)
        End Try
    End Sub

End Class
