<%@ Page Language="vb" %>
<%-- The older password reset page (linked by account_lockout.aspx): the account's reset form, Account/ForgotPassword. --%>
<% Response.Redirect("Account/ForgotPassword") %>
