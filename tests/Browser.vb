Imports System.Configuration
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Npgsql

''' <summary>
''' Drives the started site (SITE_URL) over HTTP as a browser does: signs in through the stand-in, opens a page
''' and posts its form back with the fields it holds, an event target or the clicked image button.
''' </summary>
Public Class Browser
    Public Shared ReadOnly Site As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080")
    Private ReadOnly _client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
    Private _url As Uri
    Public Property Html As String
    Public ReadOnly Fields As New Dictionary(Of String, String)

    ''' <summary>The IP Diagnosis page's address for an admission and doctor.</summary>
    Public Shared Function Page(ByVal ptNo As String, ByVal ipNo As String, ByVal doCode As String, Optional ByVal admitDate As String = "01/12/2026", Optional ByVal cvSlno As String = "1") As String
        Return "/EMR/IPDiagnosis.aspx?Pt_No=" & ptNo & "&IpNo=" & ipNo & "&DoCode=" & doCode & "&Admitdate=" & admitDate & "&CvSlno=" & cvSlno & "&TrSlno=1&Cmodule=EMR"
    End Function

    ''' <summary>Opens the address, signed in first as userCode (Nothing: not signed in).</summary>
    Public Function Open(ByVal address As String, Optional ByVal userCode As String = "ADMIN") As Browser
        If userCode IsNot Nothing Then address = "/Login.aspx?UserCode=" & userCode & "&UserName=" & userCode & "&HoCode=H01&ReturnUrl=" & WebUtility.UrlEncode(address)
        Take(_client.GetAsync(Site & address).Result)
        Return Me
    End Function

    ''' <summary>Posts the form back: the event target, or the image button clicked.</summary>
    Public Function Post(Optional ByVal target As String = "", Optional ByVal image As String = Nothing) As Browser
        Dim form As New Dictionary(Of String, String)(Fields)
        form("__EVENTTARGET") = target
        form("__EVENTARGUMENT") = ""
        If image IsNot Nothing Then
            form(image & ".x") = "4"
            form(image & ".y") = "4"
        End If
        Take(_client.PostAsync(_url, New FormUrlEncodedContent(form)).Result)
        Return Me
    End Function

    Public Function GetText(ByVal address As String) As String
        Return _client.GetStringAsync(Site & address).Result
    End Function

    Public ReadOnly Property Address As Uri
        Get
            Return _url
        End Get
    End Property

    Private Sub Take(ByVal response As HttpResponseMessage)
        _url = response.RequestMessage.RequestUri
        Html = response.Content.ReadAsStringAsync().Result
        Fields.Clear()
        For Each tag As Match In Regex.Matches(Html, "<input\b[^>]*>")
            Dim a = Attributes(tag.Value)
            If Not a.ContainsKey("name") Then Continue For
            Select Case If(a.ContainsKey("type"), a("type"), "text")
                Case "text", "hidden"
                    Fields(a("name")) = If(a.ContainsKey("value"), a("value"), "")
                Case "checkbox"
                    If a.ContainsKey("checked") Then Fields(a("name")) = "on"
            End Select
        Next
        For Each tag As Match In Regex.Matches(Html, "(<select\b[^>]*>)(.*?)</select>", RegexOptions.Singleline)
            Dim options = Regex.Matches(tag.Groups(2).Value, "<option\b[^>]*>").Cast(Of Match).Select(Function(o) Attributes(o.Value)).ToList()
            Dim chosen = If(options.FirstOrDefault(Function(o) o.ContainsKey("selected")), options.First())
            Fields(Attributes(tag.Groups(1).Value)("name")) = chosen("value")
        Next
        For Each tag As Match In Regex.Matches(Html, "(<textarea\b[^>]*>)(.*?)</textarea>", RegexOptions.Singleline)
            Fields(Attributes(tag.Groups(1).Value)("name")) = WebUtility.HtmlDecode(tag.Groups(2).Value).TrimStart(ChrW(13), ChrW(10))
        Next
    End Sub

    Private Shared Function Attributes(ByVal tag As String) As Dictionary(Of String, String)
        Dim a As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(tag, "([\w-]+)(?:=""([^""]*)"")?")
            a(m.Groups(1).Value.ToLowerInvariant()) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        Return a
    End Function

    ''' <summary>The posted names of a repeater's rows (ctl prefixes), in order; the entry row is the last of rptItemSelection.</summary>
    Private Function Rows(ByVal repeater As String) As List(Of String)
        Return Fields.Keys.Select(Function(k) Regex.Match(k, "^" & repeater & "\$ctl\d+(?=\$txtICD$)").Value).Where(Function(k) k <> "").ToList()
    End Function

    ''' <summary>The ICD codes listed by a repeater (rptItemSelection: the current list, rptPrevDiagnosis: the previous one).</summary>
    Public Function Codes(Optional ByVal repeater As String = "rptItemSelection") As List(Of String)
        Dim names = Rows(repeater)
        If repeater = "rptItemSelection" Then names.RemoveAt(names.Count - 1)
        Return names.Select(Function(n) Fields(n & "$txtICD")).ToList()
    End Function

    ''' <summary>The posted name of a control of the entry row.</summary>
    Public Function Entry(ByVal id As String) As String
        Return Rows("rptItemSelection").Last() & "$" & id
    End Function

    ''' <summary>The posted name of a control of the row that lists the ICD code.</summary>
    Public Function Row(ByVal code As String, ByVal id As String, Optional ByVal repeater As String = "rptItemSelection") As String
        Return Rows(repeater).First(Function(n) Fields(n & "$txtICD") = code) & "$" & id
    End Function

    ''' <summary>Fills the entry row and clicks its OK image.</summary>
    Public Function Add(ByVal code As String, ByVal description As String, Optional ByVal level As String = Nothing, Optional ByVal type As String = "Provisional") As Browser
        Fields(Entry("txtICD")) = code
        Fields(Entry("txtDiagnosis")) = description
        Fields(Entry("txtIcdVersion")) = "10"
        If level IsNot Nothing Then Fields(Entry("cmbLevel")) = level
        Fields(Entry("cmbType")) = type
        Return Post(image:=Entry("imgAdd"))
    End Function

    ''' <summary>One value of a query on the database, with its parameters @p0, @p1, ...</summary>
    Public Shared Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using cn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("EMR").ConnectionString)
            cn.Open()
            Using cmd As New NpgsqlCommand(sql, cn)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, values(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function
End Class
