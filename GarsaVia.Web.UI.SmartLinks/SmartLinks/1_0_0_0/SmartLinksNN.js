// SmartLinks browser layer for layer browsers (document.layers): positioned elements are layers.
function slE(id, d) {
	var l, i;
	d = d || document;
	if (d.layers[id])
		return d.layers[id];
	for (i = 0; i < d.layers.length; i++)
		if ((l = slE(id, d.layers[i].document)) != null)
			return l;
	return null;
}

function slH(e, h) {
	e.document.open();
	e.document.write(h);
	e.document.close();
}

function slP(e) {
	return [e.pageX, e.pageY];
}

function slZ(e) {
	return [e.document.width, e.document.height];
}

function slM(e, x, y) {
	e.moveTo(x, y);
}

function slV(e, v) {
	e.visibility = v ? 'show' : 'hide';
}

function slN(id, h, z) {
	var e = new Layer(window.innerWidth);
	e.id = id;
	e.zIndex = z;
	e.visibility = 'hide';
	slH(e, h);
	return e;
}
