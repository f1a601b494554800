<%-- Stand-in for the larger application's sign-in service (not rebuilt here): it signs in the doctor
     named by the request's DoCode and sends the browser back to ReturnUrl. --%>
<%@ Page Language="VB" %>
<script runat="server">
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Request("DoCode") <> "" Then
            Session("DoCode") = Request("DoCode")
            Response.Redirect(If(Request("ReturnUrl"), "~/EMR/TreatmentBoard.aspx"))
        End If
    End Sub
</script>
<html><body><form method="get"><input type="hidden" name="ReturnUrl" value="<%= HttpUtility.HtmlAttributeEncode(Request("ReturnUrl")) %>" />Doctor code <input name="DoCode" /> <input type="submit" value="Sign in" /></form></body></html>
