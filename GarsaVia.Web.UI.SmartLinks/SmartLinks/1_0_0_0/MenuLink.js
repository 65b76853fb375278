// MenuLink client: the menu (slm), its nodes (sln), template sets (slts) and layout managers
// (sllmh, sllmv). The browser parts (slmI: an item's markup, slmS: what a popup needs to show
// over windowed elements) come from MenuLinkW3C.js, MenuLinkOP.js or MenuLinkNN.js.
slLoad('MenuLink');

// A node: Data holds its fields; Width, Height, HRef, Target, QueryID, ts (template set slot),
// epb (postback flag), lmi (layout manager), pa and pva (popup alignment) are set by the server.
function sln() {}
sln.prototype.ini = function () {
	this.Data = {};
	this.c = [];
	return this;
};

// A field of the node, or of the nearest parent that has it.
sln.prototype.val = function (f) {
	for (var n = this; n; n = n.p)
		if (n.Data[f] != null)
			return n.Data[f];
	return '';
};

// The node's value of a (pa, pva), or the nearest parent's; 0 when none has one.
sln.prototype.inh = function (a) {
	for (var n = this; n; n = n.p)
		if (n[a])
			return n[a];
	return 0;
};

// The node constructors hand their remaining arguments, the child nodes, to this.
function slmnc(n, a, i) {
	for (; i < a.length; i++) {
		a[i].p = n;
		n.c[n.c.length] = a[i];
	}
	return n;
}

// A template set: normal and active templates, the offsets of the popup a top-level node opens
// and of one a deeper node opens, and optionally a popup container template with its offset
// and size offset.
function slts() {}
slts.prototype.ini = function (n, a, pw, ph, cw, ch, c, ow, oh, sw, sh) {
	this.n = n;
	this.a = a;
	this.po = [pw, ph];
	this.cpo = [cw, ch];
	this.c = c;
	this.co = [ow, oh];
	this.cso = [sw, sh];
	return this;
};

// Layout managers: the markup that lays a node's items out, where the popup of one of its
// items opens (beside the item at p, size z, for a popup of size s; pa 2 = to the left,
// pva 2 = upwards) and the manager of the popups.
function sllm(sep, below, clm) {
	this.sep = sep;
	this.below = below;
	this.clm = clm;
}
sllm.prototype.write = function (items) {
	return '<table border=0 cellpadding=0 cellspacing=0><tr><td>' + items.join(this.sep) + '</td></tr></table>';
};
sllm.prototype.at = function (p, z, s, pa, pva) {
	if (this.below)
		return [pa == 2 ? p[0] + z[0] - s[0] : p[0], pva == 2 ? p[1] - s[1] : p[1] + z[1]];
	return [pa == 2 ? p[0] - s[0] : p[0] + z[0], pva == 2 ? p[1] + z[1] - s[1] : p[1]];
};
var sllmh = new sllm('</td><td>', 1, 'sllmv');
var sllmv = new sllm('</td></tr><tr><td>', 0, 'sllmv');

// The menu: the names of the client event handlers, the dummy image, the root node, the default
// template set slot, the event model (0 Server, 1 Alternative), the postback flag, the postback
// script (<%@%> stands for the node's QueryID), the style of an absolutely positioned menu and
// the overlapping mode (1 Windowed).
function slm() {}
slm.prototype.ini = function (sp, hp, ck, rc, mo, mu, d, r, ts, em, epb, pbs, st, om) {
	this.ev = {sp: sp, hp: hp, ck: ck, rc: rc, mo: mo, mu: mu};
	this.d = d;
	this.r = r;
	this.ts = ts;
	this.em = em;
	this.epb = epb;
	this.pbs = pbs;
	this.st = st;
	this.om = om;
	return this;
};

// Finds the menu's own slot and numbers the nodes, giving each its template set.
slm.prototype.nz = function () {
	for (var i = 0; i < sli.length; i++)
		if (sli[i] == this)
			this.id = i;
	this.x = 'sli[' + this.id + '].';
	this.ns = [];
	this.act = [];
	this.num(this.r);
	return this;
};
slm.prototype.num = function (n) {
	n.i = this.ns.length;
	this.ns[n.i] = n;
	if (n.p)
		n.s = sli[n.ts != null ? n.ts : this.ts];
	for (var i = 0; i < n.c.length; i++)
		this.num(n.c[i]);
};

// Calls a client event handler given by name (or as script); its result, or undefined.
slm.prototype.fire = function (k, n) {
	var h = this.ev[k], f;
	if (!h)
		return;
	f = eval(h);
	if (typeof f == 'function')
		return f(this, n);
};

// The layout manager of a node's items.
slm.prototype.lm = function (n) {
	if (n.lmi)
		return window[n.lmi];
	return n.p ? window[this.lm(n.p).clm] : sllmh;
};

slm.prototype.eid = function (n) {
	return 'slm' + this.id + '_' + n.i;
};

slm.prototype.item = function (n, a) {
	return (a ? n.s.a : n.s.n).fill(n, n.Width, n.Height);
};

// The markup of a node's items, laid out by its layout manager.
slm.prototype.items = function (n) {
	var a = [], c, s;
	for (var i = 0; i < n.c.length; i++) {
		c = n.c[i];
		s = (c.Width > 0 ? 'width:' + c.Width + 'px;' : '') + (c.Height > 0 ? 'height:' + c.Height + 'px;' : '');
		a[i] = slmI(this.eid(c), this.x, c.i, s, this.item(c, 0));
	}
	return this.lm(n).write(a);
};

// Writes the top-level items where the control stands.
slm.prototype.render = function () {
	document.write('<div id="slm' + this.id + '"' + (this.st ? ' ' + this.st : '') + '>' + this.items(this.r) + '</div>');
};

// Shows or hides the popup of node n, made on first use below its item.
slm.prototype.pop = function (n, v) {
	var e = n.pe, s = n.s, z, p, o, pa, pva;
	if (!e) {
		if (!v)
			return;
		e = n.pe = slN(this.eid(n) + 'p', this.items(n), 1000 + 2 * n.i);
		if (s.c)
			n.ce = slN(this.eid(n) + 'c', '', 999 + 2 * n.i);
	}
	if (v) {
		z = slZ(e);
		p = this.lm(n.p).at(slP(slE(this.eid(n))), slZ(slE(this.eid(n))), z, n.inh('pa'), n.inh('pva'));
		o = n.p == this.r ? s.po : s.cpo;
		slM(e, p[0] + o[0], p[1] + o[1]);
		if (n.ce) {
			slH(n.ce, s.c.fill(n, z[0] + s.cso[0], z[1] + s.cso[1]));
			slM(n.ce, p[0] + o[0] + s.co[0], p[1] + o[1] + s.co[1]);
		}
		if (this.om == 1)
			slmS(this, n, e);
		this.fire('sp', n);
	}
	else
		this.fire('hp', n);
	slV(e, v);
	if (n.ce)
		slV(n.ce, v);
	if (n.sh)
		slV(n.sh, v);
};

// Makes the nodes from the top level down to n the active ones: the others go back to normal
// and their popups close; n's popup opens.
slm.prototype.path = function (n) {
	var p = [], i, m;
	for (m = n; m && m != this.r; m = m.p)
		p[p.length] = m;
	for (i = 0; i < this.act.length; i++) {
		m = this.act[i];
		if (this.has(p, m))
			continue;
		slH(slE(this.eid(m)), this.item(m, 0));
		this.pop(m, 0);
	}
	for (i = 0; i < p.length; i++)
		if (!this.has(this.act, p[i]))
			slH(slE(this.eid(p[i])), this.item(p[i], 1));
	this.act = p;
	if (n && n.c.length)
		this.pop(n, 1);
};
slm.prototype.has = function (a, n) {
	for (var i = 0; i < a.length; i++)
		if (a[i] == n)
			return 1;
	return 0;
};

// Mouse over an item.
slm.prototype.ov = function (i) {
	var n = this.ns[i];
	clearTimeout(this.t);
	if (this.act[0] != n)
		this.path(n);
	this.fire('mo', n);
};

// Mouse out of an item: unless the mouse comes onto another item soon, the menu closes.
slm.prototype.ou = function (i) {
	var m = this;
	clearTimeout(this.t);
	this.t = setTimeout(function () { m.path(null); }, 400);
	this.fire('mu', this.ns[i]);
};

// A click follows the node's link in this window (Target is the node's data, not a frame), or
// posts back under the Server model (or, with postback on, under the Alternative model posts the
// form to the link).
slm.prototype.ck = function (i) {
	var n = this.ns[i], pb = n.epb != null ? n.epb : this.epb, f = document.forms[0];
	if (this.fire('ck', n) === false)
		return;
	if (this.em == 0 && pb)
		eval(this.pbs.replace('<%@%>', n.QueryID));
	else if (n.HRef) {
		if (pb && f) {
			f.action = n.HRef;
			f.submit();
		}
		else
			location.href = n.HRef;
	}
};

// A right click: the handler's false keeps the browser's own menu away.
slm.prototype.rc = function (i) {
	return this.fire('rc', this.ns[i]) !== false;
};
