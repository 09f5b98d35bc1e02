    <!-- End of the body: nothing more to load. -->
