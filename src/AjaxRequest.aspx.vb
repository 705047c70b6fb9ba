Imports System.Web
Imports System.Web.Script.Serialization
Imports Cylaza.Sysatro.CAS.Core

''' <summary>
''' The EMR pages' Ajax requests, answered in JSON by ReqType:
''' EMR-GetDiagnosisList (the ICD search of the diagnosis entry row) and
''' EMR-SetFavouriteDiagnosis (adds an ICD to the doctor's favourites or takes it off).
''' </summary>
Public Class AjaxRequest
    Inherits System.Web.UI.Page

    Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
        Get
            ' Page_Load is attached by Handles; name-based wiring would run it twice.
            Return False
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Dim answer As Object
            ' Request() looks the key up in the query string, form, cookies and server variables,
            ' so either GET or POST works; a missing or unknown ReqType falls to Case Else.
            Select Case Request("ReqType")
                Case "EMR-GetDiagnosisList"
                    Dim objDiagnosisBLL As New DiagnosisBLL
                    ' Only the exact text "true" passes True, which searches every ICD; any other
                    ' value, or none, limits the search to the doctor's favourites.
                    Dim dtIcd As DataTable = objDiagnosisBLL.GetDiagnosisList(Request("Filter"), Request("Mode"), Request("DoCode"), Request("Favourite") = "true")
                    Dim lstIcd As New List(Of Dictionary(Of String, Object))
                    For Each dr As DataRow In dtIcd.Rows
                        ' Each row becomes a dictionary keyed by the query's column names, so the
                        ' serializer writes one flat JSON object per ICD, e.g. {"ICD_CODE":...,
                        ' "Favourite":"Y"}.
                        lstIcd.Add(dtIcd.Columns.Cast(Of DataColumn).ToDictionary(Function(c) c.ColumnName, Function(c) dr(c)))
                    Next
                    answer = lstIcd
                Case "EMR-SetFavouriteDiagnosis"
                    Dim objIpDiagnosisBLL As New IpDiagnosisBLL
                    objIpDiagnosisBLL.SetFavouriteDiagnosis(Request("DoCode"), Request("IcdCode"), Request("Favourite") = "true")
                    ' The answer is read back from the table after the change instead of echoing
                    ' the request, so it reports what is stored; an existing favourite re-added
                    ' stays "Y".
                    Dim bFavourite As Boolean = objIpDiagnosisBLL.GetDocFavoriteDiagnosis(Request("DoCode"), Request("IcdCode"), "").Rows.Count > 0
                    answer = New Dictionary(Of String, String) From {{"Favourite", If(bFavourite, "Y", "N")}}
                Case Else
                    Response.StatusCode = 400
                    Exit Sub
            End Select
            ' The content type and body are written only once a case has built an answer; the 400
            ' and 500 paths end with an empty body.
            Response.ContentType = "application/json"
            Response.Write(New JavaScriptSerializer().Serialize(answer))
        Catch ex As Exception
            Dim _genfun As New GenFunction
            _genfun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            ' The exception is logged and swallowed, so the client sees only the status code.
            Response.StatusCode = 500
        End Try
    End Sub
End Class
