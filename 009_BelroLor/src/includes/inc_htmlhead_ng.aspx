    <!-- Head of every page: character set, viewport and the application's style sheet and script. -->
    <meta charset="utf-8" />
    <meta name="viewport" content="width=device-width, initial-scale=1.0" />
    <link href="css/belrolor.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript" src="scripts/belrolor.js"></script>
