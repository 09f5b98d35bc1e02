// versaMenu client script: the menu HTML built by versamenu.vb calls these on mouse over/out.
// vm_menuItemOver shows the item's sub-menu group below ("bl") or to the right ("rd") of it.
var vm_open = [];
function vm_menuItemOver(itemId, groupId, subGroupId, depth, pos) {
    var item = document.getElementById(itemId);
    if (item) item.className = item.className.replace(/ MenuItemOver$/, '') + ' MenuItemOver';
    while (vm_open.length >= depth) { var g = document.getElementById(vm_open.pop()); if (g) g.style.visibility = 'hidden'; }
    if (!subGroupId || !pos) return;
    var sub = document.getElementById(subGroupId);
    if (!item || !sub) return;
    var r = item.getBoundingClientRect();
    sub.style.left = (window.scrollX + (pos == 'bl' ? r.left : r.right)) + 'px';
    sub.style.top = (window.scrollY + (pos == 'bl' ? r.bottom : r.top)) + 'px';
    sub.style.visibility = 'visible';
    vm_open.push(subGroupId);
}
function vm_menuItemOut(itemId) {
    var item = document.getElementById(itemId);
    if (item) item.className = item.className.replace(/ MenuItemOver$/, '');
}
document.onclick = function () { while (vm_open.length) { var g = document.getElementById(vm_open.pop()); if (g) g.style.visibility = 'hidden'; } };
