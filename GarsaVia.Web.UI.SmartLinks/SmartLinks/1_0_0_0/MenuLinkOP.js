// MenuLink browser parts for Opera, loaded after MenuLinkW3C.js: Opera gives the page no
// contextmenu event, so a right click is taken from the mouse button; it draws popups over
// windowed elements itself, so no iframe goes under them.
function slmI(id, x, i, s, h) {
	return '<div id="' + id + '" style="cursor:pointer;' + s + '" onmouseover="' + x + 'ov(' + i + ')" onmouseout="' +
		x + 'ou(' + i + ')" onclick="' + x + 'ck(' + i + ')" onmousedown="if(event.button==2)' + x + 'rc(' + i + ')">' + h + '</div>';
}

function slmS(m, n, e) {
}
