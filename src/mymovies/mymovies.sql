-- mymovies.mdb at database version 9, as a new install creates it (SQLite: sqlite3 mymovies.mdb < mymovies.sql).
-- Text is compared and sorted without regard to case, a Yes/No column holds -1 or 0 and a Number
-- column defaults to 0, as in Jet.
CREATE TABLE tblTitles (intId INTEGER PRIMARY KEY, nvcLocalTitle TEXT COLLATE NOCASE, nvcOriginalTitle TEXT COLLATE NOCASE, ntxDescription TEXT COLLATE NOCASE, nvcDirector TEXT COLLATE NOCASE, intDirector INTEGER DEFAULT 0, intProductionYear INTEGER DEFAULT 0, datDVDRelease DATETIME, intRating INTEGER DEFAULT 0, intRuntime INTEGER DEFAULT 0, intGenre INTEGER DEFAULT 0, nvcFolder TEXT COLLATE NOCASE, nvcCover TEXT COLLATE NOCASE, intCoverWidth INTEGER DEFAULT 0, intCoverHeight INTEGER DEFAULT 0, nvcUrl TEXT COLLATE NOCASE, nvcTrailerUrl TEXT COLLATE NOCASE, bitOnline BIT NOT NULL DEFAULT 0, intOfflineNumber INTEGER DEFAULT 0, nvcTagLine TEXT COLLATE NOCASE, bitWatched BIT NOT NULL DEFAULT 0, intCertification INTEGER DEFAULT 0, nvcCertificationCause TEXT COLLATE NOCASE, intLenter INTEGER DEFAULT 0, nvcImportId TEXT COLLATE NOCASE, nvcImportGuid TEXT COLLATE NOCASE);
CREATE TRIGGER trgTitlesInsert AFTER INSERT ON tblTitles BEGIN UPDATE tblTitles SET bitOnline = -(bitOnline <> 0), bitWatched = -(bitWatched <> 0) WHERE intId = NEW.intId; END;
CREATE TRIGGER trgTitlesUpdate AFTER UPDATE OF bitOnline, bitWatched ON tblTitles BEGIN UPDATE tblTitles SET bitOnline = -(bitOnline <> 0), bitWatched = -(bitWatched <> 0) WHERE intId = NEW.intId; END;
CREATE TABLE tblGenres (intID INTEGER PRIMARY KEY, nvcName TEXT COLLATE NOCASE);
CREATE TABLE tblCertifications (intID INTEGER PRIMARY KEY, nvcName TEXT COLLATE NOCASE, intSort INTEGER DEFAULT 0);
CREATE TABLE tblDirectors (intID INTEGER PRIMARY KEY, nvcName TEXT COLLATE NOCASE, nvcUrl TEXT COLLATE NOCASE, ntxBiography TEXT COLLATE NOCASE, nvcImage TEXT COLLATE NOCASE, nvcImageUrl TEXT COLLATE NOCASE, intImageWidth INTEGER DEFAULT 0, intImageHeight INTEGER DEFAULT 0);
CREATE TABLE tblActors (intID INTEGER PRIMARY KEY, nvcName TEXT COLLATE NOCASE, nvcUrl TEXT COLLATE NOCASE, ntxBiography TEXT COLLATE NOCASE, nvcImage TEXT COLLATE NOCASE, nvcImageUrl TEXT COLLATE NOCASE, intImageWidth INTEGER DEFAULT 0, intImageHeight INTEGER DEFAULT 0);
CREATE TABLE tblTitleActor (intID INTEGER PRIMARY KEY, intTitle INTEGER DEFAULT 0, intActor INTEGER DEFAULT 0, nvcCharacter TEXT COLLATE NOCASE);
CREATE TABLE tblLoaners (intID INTEGER PRIMARY KEY, nvcName TEXT COLLATE NOCASE);
CREATE TABLE tblDatabase (intVersion INTEGER DEFAULT 0, intAmountReached INTEGER DEFAULT 0);
INSERT INTO tblDatabase (intVersion, intAmountReached) VALUES (9, 0);
INSERT INTO tblCertifications (nvcName, intSort) VALUES ('G', 1);
INSERT INTO tblCertifications (nvcName, intSort) VALUES ('PG', 2);
INSERT INTO tblCertifications (nvcName, intSort) VALUES ('PG-13', 3);
INSERT INTO tblCertifications (nvcName, intSort) VALUES ('Unrated', 4);
INSERT INTO tblCertifications (nvcName, intSort) VALUES ('R', 5);
INSERT INTO tblCertifications (nvcName, intSort) VALUES ('NC-17', 6);
