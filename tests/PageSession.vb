<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Drives the page served by run.sh as a browser does, on sample data reset for each test.
Public Class PageSession

    ''' <summary>
    ''' The HttpClient keeps cookies by default, so Open and later PostBack calls share the page's
    ''' session.
    ''' </summary>
    Private ReadOnly client As New HttpClient
    ''' <summary>
    ''' The address of the last Open; PostBack posts the form back to it.
    ''' </summary>
    Private url As String
    Public Html As String

    Public Sub New()
        ' The path climbs from the test output folder to stubs/sample-data.sql. Each test creates
        ' a PageSession first, so both databases are reset before every test. That shared state is
        ' why parallel test runs are turned off.
        Dim sample As String = IO.File.ReadAllText(IO.Path.Combine(AppContext.BaseDirectory, "../../../../stubs/sample-data.sql"))
        Execute("inventory", sample)
        Execute("inventory_hq", sample)
    End Sub

    Public Shared Function Execute(database As String, sql As String, ParamArray values() As Object) As Object
        Using connection As New MySqlConnection("Server=127.0.0.1;Database=" & database & ";User ID=inventory;Password=inventory;SslMode=Disabled")
            connection.Open()
            Dim command As New MySqlCommand(sql, connection)
            For i As Integer = 0 To values.Length - 1
                command.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return command.ExecuteScalar()
        End Using
    End Function

    ' The amount that the document holds for the material, 0 where it has no row for it.
    Public Shared Function Amount(documentID As Integer, materialID As Integer) As Decimal
        ' CDec(Nothing) is 0, which gives the 0 for a missing row. The shop is fixed at 1.
        Return CDec(Execute("inventory", "SELECT ProductAmount FROM docdetail WHERE DocumentID = @p0 AND ShopID = 1 AND ProductID = @p1", documentID, materialID))
    End Function

    Public Shared Function Document(documentID As Integer, documentTypeID As Integer, Optional requestFormID As String = "AddReduceStock_New") As String
        ' Shop 1, inventory 1 and LangID 2, which OpenDocumentTests shows to be English.
        Return "DocumentID=" & documentID & "&DocumentShopID=1&documentTypeID=" & documentTypeID & "&InvenID=1&requestFormID=" & requestFormID & "&LangID=2"
    End Function

    Public Function Open(query As String) As String
        url = "http://127.0.0.1:8080/AddMultiMaterials.aspx?" & query
        ' .Result blocks until the page arrives, and a non-success status throws.
        Html = client.GetStringAsync(url).Result
        Return Html
    End Function

    ' Posts the form back with its fields as they stand, changed by "name=value" pairs.
    Public Function PostBack(ParamArray changes() As String) As String
        Dim fields As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(Html, "<input [^>]*>")
            ' Every named input is sent whatever its type, and a missing value attribute becomes
            ' "".
            If Attribute(input.Value, "name") IsNot Nothing Then fields(Attribute(input.Value, "name")) = If(Attribute(input.Value, "value"), "")
        Next
        For Each list As Match In Regex.Matches(Html, "<select name=""[^""]*""[\s\S]*?</select>")
            Dim selected As Match = Regex.Match(list.Value, "<option[^>]*selected=""selected""[^>]*>")
            ' A select with no selected option is left out. Attribute finds the select tag's own
            ' name first, because that tag opens the block.
            If selected.Success Then fields(Attribute(list.Value, "name")) = Attribute(selected.Value, "value")
        Next
        For Each change As String In changes
            ' The key is the text before the first "=", and the value is everything after it, so a
            ' value may itself contain "=".
            fields(change.Split("="c)(0)) = change.Substring(change.IndexOf("="c) + 1)
        Next
        Dim response As HttpResponseMessage = client.PostAsync(url, New FormUrlEncodedContent(fields)).Result
        ' EnsureSuccessStatusCode throws on an error status rather than keeping an error page in
        ' Html.
        Html = response.EnsureSuccessStatusCode().Content.ReadAsStringAsync().Result
        Return Html
    End Function

    ' The table row of the material with that code, "" where the table has none.
    Public Function Row(code As String) As String
        ' The (?!</tr>) guard keeps the match inside a single row up to the code cell. Because .
        ' skips line breaks, the row must sit on one line. A failed match gives "".
        Return Regex.Match(Html, "<tr class=""row\d"" >((?!</tr>).)*<td>" & code & "</a></td>.*?</tr>").Value
    End Function

    Public Shared Function Attribute(tag As String, name As String) As String
        ' The leading \s stops a name from matching inside a longer attribute name. HtmlDecode
        ' turns entities such as &#39; back into characters.
        Dim found As Match = Regex.Match(tag, "\s" & name & "=""([^""]*)""")
        Return If(found.Success, Net.WebUtility.HtmlDecode(found.Groups(1).Value), Nothing)
    End Function

End Class
