        <!-- Page header bar. -->
        <header id="navbar">
            <div id="navbar-container" class="boxed">
                <div class="navbar-header"><a href="default.aspx" target="_top" class="navbar-brand"><span class="brand-title">belroLor</span></a></div>
            </div>
        </header>
