<%@ Page Language="VB" %>
<%-- Stand-in for the hospital system's sign-in, which this project does not hold. It checks
     nothing: it sets the session's UserCode and HoCode from the query string and opens the
     patient-select page, passing ptype on when given. --%>
<script runat="server">
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        Session("UserCode") = Request.QueryString("UserCode")
        Session("HoCode") = Request.QueryString("HoCode")
        If Request.QueryString("ptype") Is Nothing Then
            Response.Redirect("../src/THPatientSelect.aspx")
        Else
            Response.Redirect("../src/THPatientSelect.aspx?ptype=" & HttpUtility.UrlEncode(Request.QueryString("ptype")))
        End If
    End Sub
</script>
