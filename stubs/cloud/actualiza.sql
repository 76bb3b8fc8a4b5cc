-- Data of the update service stand-in (Actualiza.cs): the versions of the recharge library that were
-- published, with their changes ("A:B;C") and download link. The newest row is the one offered.
CREATE TABLE versiones (id INTEGER PRIMARY KEY, version TEXT, cambios TEXT, liga TEXT);
