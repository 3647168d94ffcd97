-- Facebook.mdb: the database the update server publishes with the plug-in TGFacebook.exe (the
-- program only downloads it; the plug-in's stand-in reads nothing from it). Its menu, in the shape
-- of MenuPrincipale.mdb.
CREATE TABLE MENU (
    IDMENU TEXT NOT NULL COLLATE NOCASE PRIMARY KEY,
    DESCRIZIONEIT TEXT COLLATE NOCASE,
    NRORDINE LONG
);
CREATE TABLE VOCI (
    IDMENU TEXT NOT NULL COLLATE NOCASE,
    IDVOCE TEXT NOT NULL COLLATE NOCASE PRIMARY KEY,
    VOCEIT TEXT COLLATE NOCASE,
    DETTAGLIIT TEXT COLLATE NOCASE,
    NRORDINE LONG NOT NULL,
    SELEZIONATO BIT NOT NULL DEFAULT FALSE,
    UNIQUE (IDMENU, NRORDINE)
);
INSERT INTO MENU (IDMENU, DESCRIZIONEIT, NRORDINE) VALUES ('principale', 'Facebook', 1);
INSERT INTO VOCI (IDMENU, IDVOCE, VOCEIT, DETTAGLIIT, NRORDINE) VALUES ('principale', 'esci', 'Esci', 'Chiude Facebook', 0);
