// SmartLinks browser layer for W3C DOM browsers.
function slE(id) {
	return document.getElementById(id);
}

function slH(e, h) {
	e.innerHTML = h;
}

function slP(e) {
	var x = 0, y = 0;
	for (; e; e = e.offsetParent) {
		x += e.offsetLeft;
		y += e.offsetTop;
	}
	return [x, y];
}

function slZ(e) {
	return [e.offsetWidth, e.offsetHeight];
}

function slM(e, x, y) {
	e.style.left = x + 'px';
	e.style.top = y + 'px';
}

function slV(e, v) {
	e.style.visibility = v ? 'visible' : 'hidden';
}

function slN(id, h, z) {
	var e = document.createElement('div');
	e.id = id;
	e.style.position = 'absolute';
	e.style.visibility = 'hidden';
	e.style.zIndex = z;
	slM(e, 0, 0);
	e.innerHTML = h;
	document.body.appendChild(e);
	return e;
}
