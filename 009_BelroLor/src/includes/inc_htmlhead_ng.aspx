    <!-- Head of every page: character set, viewport and the application's style sheets and scripts (with the versaMenu control's). -->
    <meta charset="utf-8" />
    <meta name="viewport" content="width=device-width, initial-scale=1.0" />
    <link href="css/belrolor.css" rel="stylesheet" type="text/css" />
    <link href="css/versamenu.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript" src="scripts/belrolor.js"></script>
    <script type="text/javascript" src="scripts/versamenu.js"></script>
