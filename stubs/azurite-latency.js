// Loaded into Azurite by stubs/start (node --require); not part of the emulator. The parts' storage client
// runs on Mono, whose HttpWebRequest reports a request's body write as aborted when the answer arrives
// before that write has completed on its side. On loopback Azurite answers that fast: the client then
// retries, and a retried insert fails with 409 Conflict although the first one was stored. Each answer is
// held back a few milliseconds, as any network between the POS and the storage service would.
const http = require('http');
const end = http.ServerResponse.prototype.end;
http.ServerResponse.prototype.end = function (...args) {
  setTimeout(() => end.apply(this, args), 5);
  return this;
};
