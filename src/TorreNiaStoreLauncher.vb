Imports System.Net
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.XPath
Imports System.Collections.Specialized

Public Class TorreNiaStoreLauncher

    Public Shared ReadOnly STORE_NAME As String = "Soldevo"
    Public Shared ReadOnly STORE_URL As String = "http://www.shop.example/store/" 'store folder on server that contains index.html
    Public Shared ReadOnly STORE_LOGIN_URL As String = "http://www.shop.example/store/login/LoginExternal.jsp"
    Public Shared ReadOnly STORE_TERMS_URL As String = "http://www.shop.example/store/pages/?id=User-Agreement"
    Public Shared ReadOnly SETTINGS_FILE As String = "settings.xml"

    ''' <summary>
    ''' Concatenates user name, OS version text and machine name with no separator and hashes the
    ''' result with getSHA1Hash. The same user on the same machine and OS version always gets the
    ''' same 40-character lowercase hex string. getSettingsData stores it under "serial".
    ''' </summary>
    Public Function getSystemSerialKey() As String
        Dim sb As StringBuilder = New StringBuilder
        sb.Append(Environment.UserName)
        sb.Append(Environment.OSVersion.ToString())
        sb.Append(Environment.MachineName)
        Return getSHA1Hash(sb.ToString())
    End Function

    ''' <summary>
    ''' Joined with "/" under the roaming application data folder. All three settings methods build
    ''' the file path from this, so changing it moves where settings are both read and written.
    ''' </summary>
    Private Function getSettingsFileFolder() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "/" + "StoreLauncher"
    End Function

    ''' <summary>
    ''' Creates the folder and a skeleton file with three empty elements, but only when each is
    ''' missing. An existing file is left untouched, so repeated calls keep stored values.
    ''' </summary>
    Public Sub initSettingsFile()
        Dim folder As String = getSettingsFileFolder()

        If Not Directory.Exists(folder) Then
            Directory.CreateDirectory(folder)
        End If

        Dim settingsFile As String = folder + "/" + SETTINGS_FILE

        If Not File.Exists(settingsFile) Then
            File.WriteAllText(settingsFile, "<userdata><username></username><password></password><agreed></agreed></userdata>")
        End If

    End Sub

    ''' <summary>
    ''' Always returns four keys: username, password and agreed default to an empty string, and
    ''' serial is recomputed on each call. If the file exists, only the first match of each XPath
    ''' replaces a default, and an empty or absent element keeps it. For example,
    ''' &lt;username&gt;bob&lt;/username&gt;&lt;password&gt;&lt;/password&gt; yields username "bob"
    ''' and password "".
    ''' </summary>
    Public Function getSettingsData() As Hashtable
        Dim settings As Hashtable = New Hashtable

        settings.Add("username", "")
        settings.Add("password", "")
        settings.Add("agreed", "")

        settings.Add("serial", getSystemSerialKey())

        Dim folder As String = getSettingsFileFolder()
        Dim settingsFile As String = folder + "/" + SETTINGS_FILE

        If File.Exists(settingsFile) Then
            Dim xpd As XPathDocument
            ' The XPathDocument loads the whole file into memory, so the reader and file can be
            ' closed before the navigator is used.
            Using reader As XmlReader = XmlReader.Create(settingsFile)
                xpd = New XPathDocument(reader)
            End Using

            Dim nav As XPathNavigator = xpd.CreateNavigator()

            Dim iter As XPathNodeIterator
            Dim nusername As String
            Dim npassword As String
            Dim nagreed As String


            iter = nav.Select("/userdata/username")
            If (iter.MoveNext) Then
                nusername = iter.Current.Value
                If Not String.IsNullOrEmpty(nusername) Then
                    ' Hashtable.Add throws on an existing key, so the default entry is removed
                    ' first.
                    settings.Remove("username")
                    settings.Add("username", nusername)
                End If
            End If

            iter = nav.Select("/userdata/password")
            If (iter.MoveNext) Then
                npassword = iter.Current.Value
                If Not String.IsNullOrEmpty(npassword) Then
                    settings.Remove("password")
                    settings.Add("password", npassword)
                End If
            End If

            iter = nav.Select("/userdata/agreed")
            If (iter.MoveNext) Then
                nagreed = iter.Current.Value
                If Not String.IsNullOrEmpty(nagreed) Then
                    settings.Remove("agreed")
                    settings.Add("agreed", nagreed)
                End If
            End If

        End If

        Return settings
    End Function

    ''' <summary>
    ''' Rewrites the whole file from the three arguments. Escape turns characters such as &lt; and
    ''' &amp; into entities so the XML stays well formed; "a&lt;b" is stored as "a&amp;lt;b" and
    ''' read back as "a&lt;b". The folder must already exist, as created by initSettingsFile, or
    ''' WriteAllText throws.
    ''' </summary>
    Public Sub saveSettingsData(ByVal u As String, ByVal p As String, ByVal agreed As String)

        Dim content As String = "<userdata><username>" + System.Security.SecurityElement.Escape(u) + "</username><password>" + System.Security.SecurityElement.Escape(p) + "</password><agreed>" + System.Security.SecurityElement.Escape(agreed) + "</agreed></userdata>"

        Dim folder As String = getSettingsFileFolder()
        Dim settingsFile As String = folder + "/" + SETTINGS_FILE

        File.Delete(settingsFile)

        File.WriteAllText(settingsFile, content)
    End Sub

    ''' <summary>
    ''' Posts a form with do=login, u and p as Base64 of their UTF-8 bytes, and s unchanged; "ab"
    ''' becomes bytes 0x61 0x62, sent as "YWI=". The result is the UTF-8 response body, an empty
    ''' string for an empty body, or "Communication error: " plus the exception message. Callers
    ''' tell these apart only by content.
    ''' </summary>
    Public Function getLoginTokenFromStore(ByVal u As String, ByVal p As String, ByVal s As String) As String
        Dim loginToken As String = ""

        Try
            Using client As New WebClient()
                Dim authObj = New NameValueCollection()
                authObj.Add("do", "login")
                authObj.Add("u", Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(u)))
                authObj.Add("p", Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(p)))
                authObj.Add("s", s)

                client.Headers.Add("Developer", "TorreNia")
                client.Headers.Add("DeveloperContact", "support@vendor.example")

                Dim responsebytes As Byte() = client.UploadValues(STORE_LOGIN_URL, "POST", authObj)
                Dim responsebuffer As String = New System.Text.UTF8Encoding().GetString(responsebytes)

                ' keep the answer only if some sort of user token was received from the store server
                If Not String.IsNullOrEmpty(responsebuffer) Then
                    loginToken = responsebuffer
                End If
            End Using
        Catch ex As Exception
            loginToken = "Communication error: " + ex.Message
        End Try

        Return loginToken
    End Function

    ''' <summary>
    ''' On Unix the URL is handed to xdg-open; elsewhere Process.Start receives the URL itself and
    ''' relies on the shell's association for it.
    ''' </summary>
    Public Sub openLinkInBrowser(ByVal url As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            System.Diagnostics.Process.Start("xdg-open", url)
        Else
            System.Diagnostics.Process.Start(url)
        End If
    End Sub

    ''' <summary>
    ''' True when no character falls outside ASCII letters and digits. An empty string returns true
    ''' because nothing can match, and accented letters count as non-alphanumeric.
    ''' </summary>
    Public Function IsAlphaNumeric(ByVal strToCheck As String) As Boolean
        Dim objAlphaPattern As New System.Text.RegularExpressions.Regex("[^a-zA-Z0-9]")
        Return Not objAlphaPattern.IsMatch(strToCheck)
    End Function

    Public Function getSHA1Hash(ByVal strToHash As String) As String

        Dim sha1Obj As New System.Security.Cryptography.SHA1CryptoServiceProvider
        ' ASCII encoding turns each non-ASCII character into '?', so inputs differing only there
        ' hash alike.
        Dim bytesToHash() As Byte = System.Text.Encoding.ASCII.GetBytes(strToHash)

        bytesToHash = sha1Obj.ComputeHash(bytesToHash)
        Dim strResult As String = ""

        For Each b As Byte In bytesToHash
            ' Each of the 20 bytes becomes two lowercase hex digits; byte 10 gives "0a".
            strResult += b.ToString("x2")
        Next

        Return strResult
    End Function


End Class
