-- GestioneFile.mdb: the two menus of the save dialog read from QUERY (GestioneFile.vb CreaMenu).
-- In sceltadiunfile, cartellerecenti ends the list when there are no recent folders, so it comes last;
-- in sceltadeldisco, a drive root drops rinominarecartella and every item after it, so those come last;
-- cartelle| is shown only when the folder has subfolders.
CREATE TABLE MENU (
    IDMENU VARCHAR(50) COLLATE NOCASE PRIMARY KEY,
    DESCRIZIONEIT VARCHAR(255) COLLATE NOCASE
);
CREATE TABLE VOCI (
    IDMENU VARCHAR(50) NOT NULL COLLATE NOCASE REFERENCES MENU (IDMENU),
    IDVOCE VARCHAR(50) NOT NULL COLLATE NOCASE,
    VOCEIT VARCHAR(255) COLLATE NOCASE,
    DETTAGLIIT TEXT COLLATE NOCASE,
    NRORDINE INT NOT NULL,
    PRIMARY KEY (IDMENU, IDVOCE)
);
CREATE VIEW QUERY AS
    SELECT MENU.DESCRIZIONEIT, VOCI.IDMENU, VOCI.IDVOCE, VOCI.VOCEIT, VOCI.DETTAGLIIT, VOCI.NRORDINE
    FROM MENU INNER JOIN VOCI ON MENU.IDMENU = VOCI.IDMENU;
INSERT INTO MENU (IDMENU, DESCRIZIONEIT) VALUES
('sceltadiunfile', 'Scelta della cartella in cui salvare il file'),
('sceltadeldisco', 'Scelta del disco');
INSERT INTO VOCI (IDMENU, IDVOCE, VOCEIT, DETTAGLIIT, NRORDINE) VALUES
('sceltadiunfile', 'sceltaguidata', 'Scelta guidata del disco', 'Elenca i dischi del computer, per scegliere quello in cui salvare ###nomefile###.', 0),
('sceltadiunfile', 'sceltadiretta', 'Scrittura diretta del percorso', 'Scrivi il percorso completo in cui salvare ###nomefile###.', 1),
('sceltadiunfile', 'documenti', 'Documenti', 'Salva ###nomefile### nella cartella Documenti o in una sua cartella.', 2),
('sceltadiunfile', 'desktop', 'Desktop', 'Salva ###nomefile### sul Desktop o in una sua cartella.', 3),
('sceltadiunfile', 'masterizzatore', 'Masterizzatore', 'Salva ###nomefile### nella cartella dei file da masterizzare.', 4),
('sceltadiunfile', 'cartellerecenti', 'Cartelle recenti', 'Le ultime cartelle in cui hai salvato un file.', 5),
('sceltadeldisco', 'conferma', 'Salva in ###disco###', 'Salva ###nomefile### in ###disco###.', 0),
('sceltadeldisco', 'cartelle|', 'Cartelle di ###disco###', 'Elenca le cartelle contenute in ###disco###.', 1),
('sceltadeldisco', 'creazionefile', 'Salva con un altro nome in ###disco###', 'Scrivi un altro nome per il file, che viene salvato in ###disco###.', 2),
('sceltadeldisco', 'creazionecartella', 'Crea una cartella in ###disco###', 'Crea una nuova cartella dentro ###disco### e la apre.', 3),
('sceltadeldisco', 'rinominarecartella', 'Rinomina la cartella ###disco###', 'Cambia il nome della cartella ###disco###.', 4),
('sceltadeldisco', 'cartellaprecedente', 'Cartella precedente', 'Torna a ###cartellaprecedente###.', 5),
('sceltadeldisco', 'cartellaradice', 'Radice del disco', 'Torna a ###discoradice###.', 6);
