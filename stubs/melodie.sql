-- Stand-in for the Melodie program's own database: the plainest table Songs with the columns that
-- main.vb's INSERT names.
CREATE TABLE Songs (songnumber INTEGER, SongTitle TEXT, SongText TEXT, FirstLine TEXT);
