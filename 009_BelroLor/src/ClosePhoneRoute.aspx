<%@ Page Language="vb" %>
<%-- Where a phone-routed call form (manage_call_rich / manage_call_lite with ?keypress) goes when the keys pressed
     are more than the route takes: the routed screen closes, no call is opened. --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <title>Phone route</title>
    <script type="text/javascript">
        function init() { if (window.opener) window.close(); }
    </script>
</head>
<body onload="init();">
    <p>The phone route is closed: the keys pressed match no route, so no call was opened.</p>
</body>
</html>
