        <!-- Page footer. -->
        <footer id="footer"><p class="pad-lft">belroLor</p></footer>
