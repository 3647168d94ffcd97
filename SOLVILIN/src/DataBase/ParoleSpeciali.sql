-- ParoleSpeciali.mdb: how the speech says the words marked with ¶ (Stringhe.ParoleSpeciali). ID is the
-- word as written, ¶ included; GENERICO is the text spoken instead.
CREATE TABLE VOCI (
    ID VARCHAR(255) COLLATE NOCASE PRIMARY KEY,
    GENERICO VARCHAR(255) COLLATE NOCASE,
    REALSPEAK VARCHAR(255) COLLATE NOCASE,
    ELOQUENCE VARCHAR(255) COLLATE NOCASE
);
INSERT INTO VOCI (ID, GENERICO, REALSPEAK, ELOQUENCE) VALUES
('¶Microsoft', 'Maicrosoft', 'Maicrosoft', 'Maicrosoft');
