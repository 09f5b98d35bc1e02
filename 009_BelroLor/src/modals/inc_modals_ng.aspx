    <!-- Modal dialog holder the pages' scripts fill. -->
    <div id="modalHolder" class="modal" style="display:none"></div>
