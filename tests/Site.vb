''' <summary>
''' The site that ./run starts, driven as a browser drives it: signed in, with its session cookie, posting
''' the page's form back with the fields that the browser would send. Database reaches the site's SQLite file.
''' </summary>
Public Class Browser
    ''' <summary>
    ''' One container for every request, so the session cookie set by the site comes back on later
    ''' requests.
    ''' </summary>
    Private ReadOnly cookies As New CookieContainer
    ''' <summary>
    ''' The Basic header is built once and sent on every request, redirects included.
    ''' </summary>
    Private ReadOnly authorization As String
    ''' <summary>
    ''' Url and Html hold only the last response that was not a redirect. PostBack reads the form
    ''' and its action from them.
    ''' </summary>
    Public Property Url As Uri
    Public Property Html As String

    Public Sub New(Optional ByVal user As String = "corp\secadmin", Optional ByVal password As String = "secadmin-pw")
        authorization = "Basic " & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(user & ":" & password))
    End Sub

    Public Function Open(ByVal path As String) As String
        ' Every path is resolved against the site that ./run starts on port 8080.
        Return Send(New Uri(New Uri("http://127.0.0.1:8080"), path), Nothing)
    End Function

    ''' <summary>Posts the form back: name, value pairs replace the fields of that name.</summary>
    Public Function PostBack(ParamArray ByVal fields As String()) As String
        Dim form As New List(Of KeyValuePair(Of String, String))
        ' Image inputs are left out because a browser sends them only when clicked, as name.x and
        ' name.y. An input without a value is posted as an empty string.
        For Each input As Match In Regex.Matches(Html, "<input[^>]*>")
            If Attribute(input.Value, "type") <> "image" Then
                form.Add(New KeyValuePair(Of String, String)(Attribute(input.Value, "name"), If(Attribute(input.Value, "value"), "")))
            End If
        Next
        For Each list As Match In Regex.Matches(Html, "<select[^>]* name=""([^""]*)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            ' Only options marked selected are sent. A multi-select list with several selected
            ' options gives one pair for each.
            For Each selected As Match In Regex.Matches(list.Groups(2).Value, "<option value=""([^""]*)"" selected")
                form.Add(New KeyValuePair(Of String, String)(list.Groups(1).Value, WebUtility.HtmlDecode(selected.Groups(1).Value)))
            Next
        Next
        ' All given names are removed first, and only then are the pairs added. With two
        ' SecurityGroupListBox pairs, removing inside the adding loop would delete the first SID.
        ' Fields must come in name, value pairs, or fields(i + 1) goes out of range.
        For i As Integer = 0 To fields.Length - 1 Step 2
            Dim name As String = fields(i)
            form.RemoveAll(Function(field) field.Key = name)
        Next
        For i As Integer = 0 To fields.Length - 1 Step 2
            form.Add(New KeyValuePair(Of String, String)(fields(i), fields(i + 1)))
        Next
        ' The form's action is relative, so it is resolved against the page that was last shown.
        Dim action As String = Attribute(Regex.Match(Html, "<form[^>]*>").Value, "action")
        Return Send(New Uri(Url, action), String.Join("&", form.Select(Function(field) WebUtility.UrlEncode(field.Key) & "=" & WebUtility.UrlEncode(field.Value))))
    End Function

    ''' <summary>Searches the groups whose names hold the text, as the search button does.</summary>
    Public Function Search(ByVal name As String) As String
        ' SearchButton is an image button, so the click is sent as coordinates.
        Return PostBack("SecurityGroupName", name, "SearchButton.x", "5", "SearchButton.y", "5")
    End Function

    Public Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        ' The attribute must follow whitespace and be double-quoted. The value is HTML-decoded,
        ' and a missing attribute gives Nothing.
        Dim found As Match = Regex.Match(tag, "\s" & name & "=""([^""]*)""")
        Return If(found.Success, WebUtility.HtmlDecode(found.Groups(1).Value), Nothing)
    End Function

    ''' <summary>GET, or POST with a body; redirects are followed as a browser follows them.</summary>
    Private Function Send(ByVal target As Uri, ByVal body As String) As String
        Dim request As HttpWebRequest = WebRequest.CreateHttp(target)
        request.Headers("Authorization") = authorization
        request.CookieContainer = cookies
        ' Redirects are followed by hand below, so each hop keeps the cookies and the
        ' Authorization header.
        request.AllowAutoRedirect = False
        request.Timeout = 120000
        If body IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Using writer As New IO.StreamWriter(request.GetRequestStream())
                writer.Write(body)
            End Using
        End If
        Dim response As HttpWebResponse
        Try
            response = CType(request.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            response = CType(ex.Response, HttpWebResponse)
        End Try
        Using response
            If CInt(response.StatusCode) = 302 Then
                ' The redirect is followed as a GET without the body, as a browser does after a
                ' POST, and Location is resolved against the current target.
                Return Send(New Uri(target, response.Headers("Location")), Nothing)
            End If
            Url = target
            Using reader As New IO.StreamReader(response.GetResponseStream())
                Html = reader.ReadToEnd()
            End Using
            Return Html
        End Using
    End Function
End Class

Public Module Database
    ''' <summary>
    ''' The repository root is two folders above the folder of the test assembly.
    ''' </summary>
    Private ReadOnly Root As String = IO.Path.GetFullPath(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Database).Assembly.Location), "..", ".."))
    Private ReadOnly DatabaseFile As String = IO.Path.Combine(Root, "src", "App_Data", "app.db")

    ''' <summary>A new database from the schema and the seed, as ./run makes it.</summary>
    Public Sub Reset()
        IO.File.Delete(DatabaseFile)
        ' The file is deleted first, so the connection makes a new one. Schema and seed then run
        ' as one script, and the site reads the same file.
        Execute(IO.File.ReadAllText(IO.Path.Combine(Root, "src", "App_Data", "schema.sql")) & IO.File.ReadAllText(IO.Path.Combine(Root, "stubs", "seed.sql")))
    End Sub

    Private Function Connect() As SqliteConnection
        Dim connection As New SqliteConnection("Data Source=" & DatabaseFile)
        connection.Open()
        Return connection
    End Function

    Public Sub Execute(ByVal sql As String)
        Using connection As SqliteConnection = Connect()
            Using command As New SqliteCommand(sql, connection)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>The first column of every row, as text.</summary>
    Public Function Column(ByVal sql As String) As List(Of String)
        Dim values As New List(Of String)
        Using connection As SqliteConnection = Connect()
            Using reader As SqliteDataReader = New SqliteCommand(sql, connection).ExecuteReader()
                While reader.Read()
                    ' Each value is turned into text, so a COUNT(*) is compared with a string such
                    ' as "8".
                    values.Add(reader(0).ToString())
                End While
            End Using
        End Using
        Return values
    End Function
End Module
