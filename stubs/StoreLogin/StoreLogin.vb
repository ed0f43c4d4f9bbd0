' Stand-in for the store's login page (a sign-in service that can't be had here), not the store itself.
' StoreLogin.exe PORT [ACCOUNTS_FILE] listens on http://*:PORT/; start the launcher with
' http_proxy=http://127.0.0.1:PORT so that its request for the store's address comes here.
' Each line of the accounts file (accounts.txt beside the program) is user:password.
Imports System.IO
Imports System.Net
Imports System.Text

Module StoreLogin

    Sub Main(ByVal args As String())
        Dim accountsFile As String = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "accounts.txt"))
        Dim accounts As New Dictionary(Of String, String)
        For Each line As String In File.ReadAllLines(accountsFile)
            Dim parts() As String = line.Split(New Char() {":"c}, 2)
            If parts.Length = 2 Then accounts(parts(0)) = parts(1)
        Next

        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://*:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("store login stand-in listening on port " & args(0))

        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim body As String
            Using reader As New StreamReader(context.Request.InputStream)
                body = reader.ReadToEnd()
            End Using
            Dim form = System.Web.HttpUtility.ParseQueryString(body)
            Dim user As String = decode(form("u"))
            Dim serial As String = form("s")

            Console.WriteLine("{0} {1} Developer={2} u={3} s={4}", context.Request.HttpMethod, context.Request.Url.AbsolutePath, context.Request.Headers("Developer"), user, serial)

            Dim answer As String = "Invalid username or password"
            If form("do") = "login" AndAlso accounts.ContainsKey(user) AndAlso accounts(user) = decode(form("p")) Then
                Using sha1 As New System.Security.Cryptography.SHA1Managed()
                    answer = "LOGIN_" & BitConverter.ToString(sha1.ComputeHash(Encoding.UTF8.GetBytes(user & serial))).Replace("-", "")
                End Using
            End If

            Dim bytes As Byte() = Encoding.UTF8.GetBytes(answer)
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Loop
    End Sub

    Private Function decode(ByVal value As String) As String
        Try
            Return Encoding.UTF8.GetString(Convert.FromBase64String(value))
        Catch ex As Exception
            Return ""
        End Try
    End Function

End Module
