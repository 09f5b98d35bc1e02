<%@ Page Language="vb" %>
<%-- An embedded object of the stored e-mail ShowMessage.aspx shows last (?index=N): the N-th stream of the
     HTMLStreamView that page keeps in the session (EmbeddedStreams), as its HTML body's picture links ask for it. --%>
<%
    Dim oView As Quiksoft.EasyMail.Parse.HTMLStreamView = TryCast(Session("EmbeddedStreams"), Quiksoft.EasyMail.Parse.HTMLStreamView)
    Dim intIndex As Integer = 0
    If oView Is Nothing OrElse Not Integer.TryParse(Request.QueryString("index"), intIndex) OrElse intIndex < 1 OrElse intIndex >= oView.Streams.Length Then
        Response.StatusCode = 404
        Response.End()
    End If
    Dim ms As New System.IO.MemoryStream()
    oView.Streams(intIndex).Position = 0
    oView.Streams(intIndex).CopyTo(ms)
    Response.Clear()
    Response.ContentType = "application/octet-stream"
    Response.BinaryWrite(ms.ToArray())
    Response.End()
%>
