// Preloaded into the azurite stand-in by stubs/azurite.sh (node --require). An answer without content (204, as
// to a table insert, update or create) leaves 50 ms after it is ready, not at once. Mono's HttpWebRequest ends the
// operation as soon as such an answer comes in and closes the connection: an answer that arrives before Mono has
// completed its own write of the request body aborts that write ("Unable to read data from the transport
// connection: Operation aborted"), and the storage library then sends the request again, so that an insert the
// service has already made comes back as 409 EntityAlreadyExists. An answer with content ends only once the
// caller reads it, after its write, and leaves at once.
"use strict";
const http = require("http");
const end = http.ServerResponse.prototype.end;
http.ServerResponse.prototype.end = function (...args) {
  if (this.statusCode !== 204) return end.apply(this, args);
  setTimeout(() => end.apply(this, args), 50);
  return this;
};
