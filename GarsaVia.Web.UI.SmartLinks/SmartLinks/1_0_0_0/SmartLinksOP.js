// SmartLinks browser layer for Opera: loaded after SmartLinksW3C.js, whose functions Opera
// runs as they are; what differs for Opera is in MenuLinkOP.js.
