Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>AjaxRequest.aspx: the ICD search of the entry row and the favourite star.</summary>
Public Class AjaxRequestTests
    ''' <summary>The ICDs found, each as its JSON object's text.</summary>
    Private Shared Function Search(ByVal filter As String, ByVal mode As String, ByVal all As Boolean, Optional ByVal doCode As String = "D002") As List(Of String)
        ' Boolean.ToString gives "True", so it is lower-cased to match the handler's test against
        ' "true"; the filter is escaped so spaces and commas survive the query string.
        Dim json = New Browser().GetText("/AjaxRequest.aspx?ReqType=EMR-GetDiagnosisList&PtNo=PT1001&VisitNo=IP2001&DoCode=" & doCode & "&OPIP=IP&Filter=" & Uri.EscapeDataString(filter) & "&Mode=" & mode & "&Favourite=" & all.ToString().ToLowerInvariant())
        ' The JSON array is split on braces, which holds only because each ICD object is flat and
        ' no value contains a closing brace.
        Return Regex.Matches(json, "\{[^}]*\}").Cast(Of Match).Select(Function(m) m.Value).ToList()
    End Function

    Private Shared Function Codes(ByVal found As List(Of String)) As String()
        ' Codes keep the server's order, which is ORDER BY icd_code.
        Return found.Select(Function(icd) Regex.Match(icd, """ICD_CODE"":""([^""]*)""").Groups(1).Value).ToArray()
    End Function

    <Fact>
    Public Sub SearchFindsByDescriptionOrCodeAmongAllOrTheFavourites()
        Dim found = Search("pneumonia", "ICDDESC", True)
        Assert.Equal({"J18.9"}, Codes(found))
        Assert.Equal("{""ICD_CODE"":""J18.9"",""ICD_DESC"":""Pneumonia, unspecified"",""ICD_VERSION"":""10"",""DGCAT_CODE"":""RESP"",""Favourite"":""Y""}", found(0))
        ' ICDCODE mode is a case-insensitive prefix match, so "i" finds only the codes starting
        ' with I.
        Assert.Equal({"I10", "I21.9", "I50.9"}, Codes(Search("i", "ICDCODE", True)))
        ' favourites only: D002 keeps J18.9 and J44.1
        Assert.Equal({"J44.1"}, Codes(Search("chronic", "ICDDESC", False)))
        Assert.Empty(Search("hypertension", "ICDDESC", False))
        ' An empty filter matches every ICD: among D002's favourites that leaves two, among all
        ' ICDs 14, below the limit of 50.
        Assert.Equal({"J18.9", "J44.1"}, Codes(Search("", "ICDCODE", False)))
        Assert.Equal(14, Search("", "ICDDESC", True).Count)
    End Sub

    <Fact>
    Public Sub TheStarTogglesTheFavouriteSeenByTheNextLoad()
        Dim b As New Browser()
        ' Each call reopens the page, so every check sees the favourite as loaded fresh from the
        ' database.
        Dim star = Function() Regex.Match(b.Open(Browser.Page("PT1001", "IP2001", "D001")).Html, "<img[^>]*data-icdcode=""J18.9""[^>]*>").Value
        Assert.Contains("data-fav=""1""", star())
        ' Turning D001's favourite off and then on again leaves the data as the test found it.
        Assert.Equal("{""Favourite"":""N""}", b.GetText("/AjaxRequest.aspx?ReqType=EMR-SetFavouriteDiagnosis&DoCode=D001&IcdCode=J18.9&Favourite=false"))
        Assert.Contains("data-fav=""0""", star())
        Assert.Contains("Click to Add to favourites", star())
        Assert.Equal("{""Favourite"":""Y""}", b.GetText("/AjaxRequest.aspx?ReqType=EMR-SetFavouriteDiagnosis&DoCode=D001&IcdCode=J18.9&Favourite=true"))
        Assert.Contains("data-fav=""1""", star())
    End Sub
End Class
