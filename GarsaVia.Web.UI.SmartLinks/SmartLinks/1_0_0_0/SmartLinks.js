// SmartLinks client library: the tables the server's script blocks fill, templates, and the
// loading of the browser layer. slg (the folder or loader URL) is set by the server before this
// file loads; sls holds the strings and sli the instances the server's script creates.
var sls = [], sli = [], slg;

// The browser layer: SmartLinksW3C.js (with SmartLinksOP.js on top for Opera) or, for
// layer browsers, SmartLinksNN.js. Each defines slE(id), slH(e, html), slP(e) -> [x, y],
// slZ(e) -> [w, h], slM(e, x, y), slV(e, show) and slN(id, html, z) (a new hidden popup).
var slv = document.layers ? ['NN'] : window.opera ? ['W3C', 'OP'] : ['W3C'];

// Writes the script tags of the variants of a file, so they run before the page goes on.
function slLoad(name) {
	for (var i = 0; i < slv.length; i++)
		document.write('<script language="javascript" src="' + slg + name + slv[i] + '.js"><\/script>');
}
slLoad('SmartLinks');

// Preloads an image and gives its URL back.
function slpi(v) {
	var i = new Image();
	i.src = v;
	slpi.l[slpi.l.length] = i;
	return v;
}
slpi.l = [];

// A template: sls indexes of literal and placeholder pieces in turn, then the width and height
// the template itself adds to the content.
function slt() {}
slt.prototype.ini = function () {
	var a = arguments, n = a.length - 2;
	this.p = [];
	for (var i = 0; i < n; i++)
		this.p[i] = sls[a[i]];
	this.wo = a[n];
	this.ho = a[n + 1];
	return this;
};

// The template's markup for node n: "@field" is the node's field, innerWidth and innerHeight
// (cInnerWidth, cInnerHeight in a popup container) are w and h less the template's own size,
// empty while the size is automatic (0 or less).
slt.prototype.fill = function (n, w, h) {
	var s = '', p = this.p, v;
	for (var i = 0; i < p.length; i++) {
		v = p[i];
		if (i % 2) {
			if (v.charAt(0) == '@')
				v = n.val(v.substring(1));
			else if (v == 'innerWidth' || v == 'cInnerWidth')
				v = w > 0 ? w - this.wo : '';
			else if (v == 'innerHeight' || v == 'cInnerHeight')
				v = h > 0 ? h - this.ho : '';
		}
		s += v;
	}
	return s;
};
