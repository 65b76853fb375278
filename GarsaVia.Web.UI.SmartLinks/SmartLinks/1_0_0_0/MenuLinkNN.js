// MenuLink browser parts for layer browsers: an item is an inline layer inside a link, since a
// layer takes no clicks; a right click is the link's mouse-down with button 3; layers are drawn
// over windowed elements, so no shim goes under popups.
function slmI(id, x, i, s, h) {
	return '<a href="javascript:' + x + 'ck(' + i + ')" onmouseover="' + x + 'ov(' + i + ')" onmouseout="' + x + 'ou(' + i +
		')" onmousedown="return event.which!=3||' + x + 'rc(' + i + ')"><ilayer id="' + id + '">' + h + '</ilayer></a>';
}

function slmS(m, n, e) {
}
