-- Stand-in for the ERP's company database (SQL Server): the tables and columns that the program
-- and the ERP stand-in name, in PostgreSQL, with a little sample data.
CREATE SCHEMA cdn;

-- The given T-SQL joins text with +, e.g. '[' + Gru_Nazwa + '] ' + Gru_Opis.
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);

CREATE TABLE cdn.Firma (Fir_Numer int PRIMARY KEY, Fir_Wartosc text);
INSERT INTO cdn.Firma VALUES (1494, '1');

-- Gru_Typ 1: purchase registers, 2: sales registers.
CREATE TABLE cdn.Grupy (Gru_GruID serial PRIMARY KEY, Gru_Typ int, Gru_Nazwa text, Gru_Opis text);
INSERT INTO cdn.Grupy (Gru_Typ, Gru_Nazwa, Gru_Opis) VALUES
  (1, 'ZAKUP', 'Rejestr zakupu'), (1, 'ZAKUP_SRT', 'Zakup środków trwałych'),
  (2, 'SPRZEDAŻ', 'Rejestr sprzedaży'), (2, 'SPRZ_EXP', 'Sprzedaż eksportowa');

CREATE TABLE cdn.Kategorie (Kat_KatID int PRIMARY KEY, Kat_ParentID int, Kat_KodSzczegol text,
  Kat_Opis text, Kat_Typ int, Kat_Nieaktywny int NOT NULL DEFAULT 0);
INSERT INTO cdn.Kategorie VALUES
  (1, NULL, 'KOSZTY', 'Koszty ogólne', 1, 0), (2, 1, 'MATERIAŁY', 'Zakup materiałów', 1, 0),
  (3, 1, 'USŁUGI', 'Usługi obce', 1, 0), (4, NULL, 'STARE', 'Nieużywana kategoria', 1, 1),
  (5, NULL, 'PRZYCHODY', 'Przychody ogólne', 2, 0), (6, 5, 'TOWARY', 'Sprzedaż towarów', 2, 0);

CREATE TABLE cdn.FormyPlatnosci (FPl_FPlID serial PRIMARY KEY, FPl_Nazwa text);
INSERT INTO cdn.FormyPlatnosci (FPl_Nazwa) VALUES
  ('gotówka'), ('czek'), ('przelew'), ('kredyt'), ('karta płatnicza'), ('kompensata');

CREATE TABLE cdn.Waluty (WNa_WNaID serial PRIMARY KEY, WNa_Symbol text);

CREATE TABLE cdn.Kontrahenci (Knt_KntID serial PRIMARY KEY, Knt_Kod text NOT NULL,
  Knt_Nip text, Knt_NipKraj text, Knt_Nazwa1 text, Knt_Nazwa2 text, Knt_Nazwa3 text,
  Knt_Ulica text, Knt_KodPocztowy text, Knt_Miasto text, Knt_Kraj text, Knt_KrajISO text,
  Knt_Finalny int, Knt_Export int);
INSERT INTO cdn.Kontrahenci (Knt_Kod, Knt_Nazwa1) VALUES ('!NIEOKREŚLONY!', '!NIEOKREŚLONY!');

CREATE TABLE cdn.VatNag (VaN_VaNID serial PRIMARY KEY, VaN_Typ int, VaN_Rejestr text,
  VaN_Dokument text, VaN_PodmiotTyp int, VaN_PodID int REFERENCES cdn.Kontrahenci, VaN_NipE text,
  VaN_JPK_FA int, VaN_KatID int REFERENCES cdn.Kategorie, VaN_DataZap date, VaN_DataWys date,
  VaN_DataOpe date, VaN_FPlID int REFERENCES cdn.FormyPlatnosci, VaN_WNaID int REFERENCES cdn.Waluty,
  VaN_Termin date, VaN_Korekta int, VaN_KorektaDo text, VaN_NrKSeF text,
  VaN_KSeFDataPrzyjecia timestamp, VaN_KodyJPK text);

CREATE TABLE cdn.VatTab (VaT_VaTID serial PRIMARY KEY, VaT_VaNID int NOT NULL REFERENCES cdn.VatNag,
  VaT_KatID int REFERENCES cdn.Kategorie, VaT_Stawka numeric(5,2), VaT_Flaga int, VaT_Netto numeric(15,2),
  VaT_VAT numeric(15,2), VaT_Odliczenia int, VaT_RodzajZakupu int);
