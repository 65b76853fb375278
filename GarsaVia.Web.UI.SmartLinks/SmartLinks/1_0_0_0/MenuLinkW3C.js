// MenuLink browser parts for W3C DOM browsers.

// An item: its element id, the menu's expression prefix, the node number, the item's size style
// and its markup.
function slmI(id, x, i, s, h) {
	return '<div id="' + id + '" style="cursor:pointer;' + s + '" onmouseover="' + x + 'ov(' + i + ')" onmouseout="' +
		x + 'ou(' + i + ')" onclick="' + x + 'ck(' + i + ')" oncontextmenu="return ' + x + 'rc(' + i + ')">' + h + '</div>';
}

// Overlapping mode Windowed: an iframe under the popup e of node n hides windowed elements
// (select boxes) that would otherwise show through it.
function slmS(m, n, e) {
	var f = n.sh, z = slZ(e);
	if (!f) {
		f = n.sh = document.createElement('iframe');
		f.src = m.d;
		f.frameBorder = 0;
		f.style.position = 'absolute';
		f.style.zIndex = e.style.zIndex - 2;
		document.body.appendChild(f);
	}
	f.style.left = e.style.left;
	f.style.top = e.style.top;
	f.style.width = z[0] + 'px';
	f.style.height = z[1] + 'px';
}
