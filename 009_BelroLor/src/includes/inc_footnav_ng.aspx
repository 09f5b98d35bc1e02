            <!-- Footer navigation (inside the form). -->
            <nav id="mainnav-container"></nav>
