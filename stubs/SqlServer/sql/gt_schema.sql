-- Stand-in: a schema of the Subiekt GT database for this project's tests and tries, created on PostgreSQL.
-- Runs after compat.sql (as role sa, in the new database); only the columns the program and the new code use.
-- Names are unquoted (lower case in PostgreSQL), SQL Server's types map as bit -> boolean, money -> numeric(19,4), datetime -> timestamp, image -> bytea.
--
-- Tables only the stand-ins and the new code use (not read by the program's own SQL):
--   ins_ident          id counters, ido_Wartosc = last id used per table (ido_Nazwa = table name as GT spells it)
--   pd_Uzytkownik      GT users; pd_Sesja  sessions; pd_Podmiot  the firm, GT version in pd_Wersja, pd_Produkt
--   pw_Pole            custom field definitions (pw_Dane holds the values)
--   sl_WalutaKurs      exchange rates: wk_Kurs = PLN for 1 unit of wk_Symbol (sl_Waluta.wl_Symbol) from day wk_Data;
--                      PobierzKursWalutyWgParametrow takes the latest on or before the document date, none -> error
--   dok__Dokument / dok_Pozycja columns for the Sfera stand-in's KFS (dok_Typ 14): dok_DoDokNrPelny, dok_DoDokDataWyst,
--                      ob_Lp, ob_Opis, ob_PrzyczynaKorektyId; split payment goes to dok_MechanizmPodzielonejPlatnosci (Form1.WyliczKhObroty reads it)
--   vwZstSprzWgKhnt    documents joined with their lines; it leaves out the columns Form1.WyliczKhObroty names unqualified
--                      (dok_Uwagi, dok_MechanizmPodzielonejPlatnosci), or they would be ambiguous
-- Seed (a new GT database): VAT rates 23, 8, 5, 0, zw (vat_Id 1-5); warehouse 1 'MAG'; currencies PLN (wl_Id 1, the base
--   currency, the program takes 'PLN' as such) and EUR (wl_Id 2), both active; GT user 1 'Szef' password 'szef';
--   firm pd_Id 1, version 6450, Subiekt, address adr_Id 1 (adr_TypAdresu 7) NIP 526-10-00-011; dok_Parametr for the
--   types 2 (0,1,2,3,5), 6 (0,1,2) and 14 (KFS); print header 1 and default templates 1-4 for types 131,132,128,121;
--   ins_ident rows for every table with ids. No customers, goods, documents or rates.

CREATE SCHEMA IF NOT EXISTS dbo;
SET search_path = dbo, public;

DO $$ BEGIN
  IF NOT EXISTS (SELECT 1 FROM pg_proc p JOIN pg_namespace n ON n.oid = p.pronamespace
                 WHERE n.nspname = 'dbo' AND p.proname = 'fnmake_dokparam') THEN
    CREATE FUNCTION dbo.fnMAKE_DOKPARAM(typ integer, podtyp integer) RETURNS integer
      LANGUAGE sql IMMUTABLE AS 'SELECT typ * 65536 + podtyp';
  END IF;
END $$;

CREATE TABLE ins_ident (ido_Nazwa varchar(50) PRIMARY KEY, ido_Wartosc integer NOT NULL DEFAULT 0);

CREATE TABLE pd_Podmiot (pd_Id integer PRIMARY KEY, pd_Nazwa varchar(255), pd_Wersja integer NOT NULL, pd_Produkt varchar(20) NOT NULL);
CREATE TABLE pd_Uzytkownik (uz_Id integer PRIMARY KEY, uz_Identyfikator varchar(20) NOT NULL, uz_Nazwisko varchar(51),
  uz_Imie varchar(20), uz_Haslo varchar(50), uz_Aktywny boolean NOT NULL DEFAULT true);
CREATE TABLE pd_Sesja (ses_Id integer PRIMARY KEY, ses_UzytkownikId integer, ses_Aplikacja integer, ses_Start timestamp, ses_Host varchar(50));

CREATE TABLE sl_StawkaVAT (vat_Id integer PRIMARY KEY, vat_Symbol varchar(5) NOT NULL, vat_Stawka numeric(19,4) NOT NULL);
CREATE TABLE sl_Waluta (wl_Id integer PRIMARY KEY, wl_Symbol varchar(3) NOT NULL, wl_Nazwa varchar(50), wl_Aktywna boolean NOT NULL DEFAULT true);
CREATE TABLE sl_WalutaKurs (wk_Id integer PRIMARY KEY, wk_Symbol varchar(3) NOT NULL, wk_Data timestamp NOT NULL, wk_Kurs numeric(19,4) NOT NULL);
CREATE TABLE sl_Magazyn (mag_Id integer PRIMARY KEY, mag_Symbol varchar(3) NOT NULL, mag_Nazwa varchar(50));
CREATE TABLE sl_GrupaTw (grt_Id integer PRIMARY KEY, grt_Nazwa varchar(50) NOT NULL);
CREATE TABLE sl_GrupaKh (grk_Id integer PRIMARY KEY, grk_Nazwa varchar(50) NOT NULL);
CREATE TABLE sl_CechaTw (ctw_Id integer PRIMARY KEY, ctw_Nazwa varchar(50) NOT NULL);
CREATE TABLE sl_CechaKh (ckh_Id integer PRIMARY KEY, ckh_Nazwa varchar(50) NOT NULL);
CREATE TABLE sl_Kategoria (kat_Id integer PRIMARY KEY, kat_Nazwa varchar(50) NOT NULL, kat_Typ integer, kat_Podtytul varchar(255));
CREATE TABLE sl_PrzyczynaKorekty (pkr_Id integer PRIMARY KEY, pkr_Nazwa varchar(100) NOT NULL);

CREATE TABLE kh__Kontrahent (kh_Id integer PRIMARY KEY, kh_Symbol varchar(20) NOT NULL, kh_IdGrupa integer,
  kh_Pole1 varchar(50), kh_Pole2 varchar(50), kh_Pole3 varchar(50), kh_Pole4 varchar(50),
  kh_Pole5 varchar(50), kh_Pole6 varchar(50), kh_Pole7 varchar(50), kh_Pole8 varchar(50));
CREATE TABLE kh_CechaKh (ck_Id integer PRIMARY KEY, ck_IdKhnt integer NOT NULL, ck_IdCecha integer NOT NULL);
CREATE TABLE adr__Ewid (adr_Id integer PRIMARY KEY, adr_IdObiektu integer NOT NULL, adr_TypAdresu integer NOT NULL,
  adr_Nazwa varchar(255), adr_Adres varchar(255), adr_Kod varchar(10), adr_Miejscowosc varchar(50), adr_NIP varchar(20));

CREATE TABLE tw__Towar (tw_Id integer PRIMARY KEY, tw_Symbol varchar(20) NOT NULL, tw_Nazwa varchar(50) NOT NULL,
  tw_Rodzaj integer NOT NULL, tw_IdGrupa integer, tw_GrupaJpkVat integer, tw_IdVatSp integer);
CREATE TABLE tw_CechaTw (cht_Id integer PRIMARY KEY, cht_IdTowar integer NOT NULL, cht_IdCecha integer NOT NULL);

CREATE TABLE dok_Parametr (dkp_Typ integer NOT NULL, dkp_Podtyp integer NOT NULL, dkp_KatId integer, PRIMARY KEY (dkp_Typ, dkp_Podtyp));
CREATE TABLE dok__Dokument (dok_Id integer PRIMARY KEY, dok_Typ integer NOT NULL, dok_Podtyp integer NOT NULL DEFAULT 0,
  dok_Nr integer, dok_NrPelny varchar(30), dok_DataWyst timestamp, dok_PlatnikId integer, dok_OdbiorcaId integer,
  dok_MagId integer, dok_Status integer NOT NULL DEFAULT 0,
  dok_WartNetto numeric(19,4) NOT NULL DEFAULT 0, dok_WartVat numeric(19,4) NOT NULL DEFAULT 0, dok_WartBrutto numeric(19,4) NOT NULL DEFAULT 0,
  dok_Waluta varchar(3) DEFAULT 'PLN', dok_WalutaKurs numeric(19,4) NOT NULL DEFAULT 1, dok_Uwagi varchar(500), dok_KatId integer,
  dok_MechanizmPodzielonejPlatnosci boolean NOT NULL DEFAULT false, dok_DoDokNrPelny varchar(50), dok_DoDokDataWyst timestamp);
CREATE TABLE dok_Pozycja (ob_Id integer PRIMARY KEY, ob_DokHanId integer NOT NULL, ob_Lp integer, ob_TowId integer, ob_TowRodzaj integer NOT NULL,
  ob_Znak smallint NOT NULL DEFAULT 1, ob_Ilosc numeric(19,4) NOT NULL DEFAULT 0, ob_CenaNetto numeric(19,4) NOT NULL DEFAULT 0,
  ob_Rabat numeric(19,4) NOT NULL DEFAULT 0, ob_WartNetto numeric(19,4) NOT NULL DEFAULT 0, ob_WartVat numeric(19,4) NOT NULL DEFAULT 0,
  ob_WartBrutto numeric(19,4) NOT NULL DEFAULT 0, ob_VatId integer, ob_VatProc numeric(19,4), ob_Opis varchar(255), ob_PrzyczynaKorektyId integer);
CREATE INDEX ix_dok_pozycja_dok ON dok_Pozycja (ob_DokHanId);
CREATE TABLE dok_OznaczeniaJpkVat (doj_IdDokumentu integer PRIMARY KEY,
  doj_SW boolean NOT NULL DEFAULT false, doj_EE boolean NOT NULL DEFAULT false, doj_TP boolean NOT NULL DEFAULT false,
  doj_TT_WNT boolean NOT NULL DEFAULT false, doj_TT_D boolean NOT NULL DEFAULT false, doj_MR_T boolean NOT NULL DEFAULT false,
  doj_MR_UZ boolean NOT NULL DEFAULT false, doj_I_42 boolean NOT NULL DEFAULT false, doj_I_63 boolean NOT NULL DEFAULT false,
  doj_B_SPV boolean NOT NULL DEFAULT false, doj_B_SPV_DOSTAWA boolean NOT NULL DEFAULT false, doj_B_MPV_PROWIZJA boolean NOT NULL DEFAULT false,
  doj_GTU1 boolean NOT NULL DEFAULT false, doj_GTU2 boolean NOT NULL DEFAULT false, doj_GTU3 boolean NOT NULL DEFAULT false,
  doj_GTU4 boolean NOT NULL DEFAULT false, doj_GTU5 boolean NOT NULL DEFAULT false, doj_GTU6 boolean NOT NULL DEFAULT false,
  doj_GTU7 boolean NOT NULL DEFAULT false, doj_GTU8 boolean NOT NULL DEFAULT false, doj_GTU9 boolean NOT NULL DEFAULT false,
  doj_GTU10 boolean NOT NULL DEFAULT false, doj_GTU11 boolean NOT NULL DEFAULT false, doj_GTU12 boolean NOT NULL DEFAULT false,
  doj_GTU13 boolean NOT NULL DEFAULT false);

CREATE VIEW vwZstSprzWgKhnt AS
  SELECT d.dok_Id, d.dok_Typ, d.dok_Podtyp, d.dok_Status, d.dok_DataWyst, d.dok_MagId, d.dok_PlatnikId, d.dok_OdbiorcaId,
         d.dok_Waluta, d.dok_WalutaKurs, p.ob_Id, p.ob_TowId, p.ob_TowRodzaj, p.ob_Znak, p.ob_Ilosc,
         p.ob_WartNetto, p.ob_WartVat, p.ob_WartBrutto
  FROM dok__Dokument d JOIN dok_Pozycja p ON p.ob_DokHanId = d.dok_Id;

CREATE TABLE fl__Flagi (flg_Id integer PRIMARY KEY, flg_Numer integer NOT NULL, flg_Text varchar(50) NOT NULL, flg_IdGrupy integer NOT NULL,
  flg_Domyslna boolean NOT NULL DEFAULT false, flg_DomyslnyKomentarz varchar(255));
CREATE TABLE fl_Wartosc (flw_IdGrupyFlag integer NOT NULL, flw_TypObiektu integer, flw_IdObiektu integer NOT NULL, flw_IdFlagi integer,
  flw_Komentarz varchar(1000), flw_IdUzytkownika integer, flw_CzasOstatniejZmiany timestamp, PRIMARY KEY (flw_IdGrupyFlag, flw_IdObiektu));

CREATE TABLE pw_Pole (pwp_Id integer PRIMARY KEY, pwp_TypObiektu integer NOT NULL, pwp_Pole varchar(50) NOT NULL,
  pwp_Nazwa varchar(100) NOT NULL, pwp_Rodzaj integer NOT NULL);
CREATE TABLE pw_Dane (pwd_Id integer PRIMARY KEY, pwd_TypObiektu integer NOT NULL, pwd_IdObiektu integer NOT NULL,
  pwd_Tekst01 varchar(255), pwd_Tekst02 varchar(255), pwd_Tekst03 varchar(255), pwd_Tekst04 varchar(255), pwd_Tekst05 varchar(255),
  pwd_Tekst06 varchar(255), pwd_Tekst07 varchar(255), pwd_Tekst08 varchar(255), pwd_Tekst09 varchar(255), pwd_Tekst10 varchar(255),
  pwd_Kwota01 numeric(19,4), pwd_Kwota02 numeric(19,4), pwd_Kwota03 numeric(19,4), pwd_Kwota04 numeric(19,4), pwd_Kwota05 numeric(19,4),
  pwd_Kwota06 numeric(19,4), pwd_Kwota07 numeric(19,4), pwd_Kwota08 numeric(19,4), pwd_Kwota09 numeric(19,4), pwd_Kwota10 numeric(19,4));

CREATE TABLE wy_Naglowek (wngl_Id integer PRIMARY KEY, wngl_TypNaglowka integer NOT NULL, wngl_Nazwa varchar(100));
CREATE TABLE wy_Wzorzec (wzw_Id integer PRIMARY KEY, wzw_Typ integer NOT NULL, wzw_Zrodlo integer, wzw_Nazwa varchar(255) NOT NULL,
  wzw_TypPliku integer, wzw_IloscKopii integer, wzw_NaglowekRaportuId integer, wzw_UkladStrony integer);
CREATE TABLE wy_WzPowiazany (wpw_Id integer PRIMARY KEY, wpw_IdWzorca integer NOT NULL,
  wpw_DrukujKP boolean, wpw_DrukujKW boolean, wpw_DrukujPZ boolean, wpw_DrukujWZ boolean,
  wpw_LiczbaKopiiKP integer, wpw_LiczbaKopiiKW integer, wpw_LiczbaKopiiPZ integer, wpw_LiczbaKopiiWZ integer,
  wpw_IdWzorcaKP integer, wpw_IdWzorcaKW integer, wpw_IdWzorcaPZ integer, wpw_IdWzorcaWZ integer,
  wpw_DrukujPrzelew boolean, wpw_LiczbaKopiiPrzelewu integer);
CREATE TABLE wy_Plik (wpl_Id integer PRIMARY KEY, wpl_WzorzecId integer NOT NULL, wpl_PlikRaportu bytea, wpl_NrStrony integer,
  wpl_NazwaPliku varchar(255));
CREATE TABLE wy_WzDomyslny (wzd_Typ integer PRIMARY KEY, wzd_WzorzecId integer NOT NULL);

-- Seed
INSERT INTO pd_Podmiot VALUES (1, 'Firma Przykładowa Sp. z o.o.', 6450, 'Subiekt');
INSERT INTO pd_Uzytkownik VALUES (1, 'Szef', 'Szef', '', 'szef', true);
INSERT INTO adr__Ewid VALUES (1, 1, 7, 'Firma Przykładowa Sp. z o.o.', 'ul. Przykładowa 1', '00-001', 'Warszawa', '526-10-00-011');
INSERT INTO sl_StawkaVAT VALUES (1, '23', 23), (2, '8', 8), (3, '5', 5), (4, '0', 0), (5, 'zw', 0);
INSERT INTO sl_Waluta VALUES (1, 'PLN', 'złoty polski', true), (2, 'EUR', 'euro', true);
INSERT INTO sl_Magazyn VALUES (1, 'MAG', 'Magazyn główny');
INSERT INTO dok_Parametr VALUES (2, 0, NULL), (2, 1, NULL), (2, 2, NULL), (2, 3, NULL), (2, 5, NULL),
  (6, 0, NULL), (6, 1, NULL), (6, 2, NULL), (14, 0, NULL);
INSERT INTO wy_Naglowek VALUES (1, 1, 'Nagłówek standardowy');
INSERT INTO wy_Wzorzec VALUES (1, 131, 1, 'KP - wzorzec standardowy', 0, 1, 1, 0), (2, 132, 1, 'KW - wzorzec standardowy', 0, 1, 1, 0),
  (3, 128, 1, 'PZ - wzorzec standardowy', 0, 1, 1, 0), (4, 121, 1, 'WZ - wzorzec standardowy', 0, 1, 1, 0);
INSERT INTO wy_WzDomyslny VALUES (131, 1), (132, 2), (128, 3), (121, 4);
INSERT INTO ins_ident VALUES ('dok__Dokument', 0), ('dok_Pozycja', 0), ('kh__Kontrahent', 0), ('kh_CechaKh', 0), ('adr__Ewid', 1),
  ('tw__Towar', 0), ('tw_CechaTw', 0), ('sl_StawkaVAT', 5), ('sl_Waluta', 2), ('sl_WalutaKurs', 0), ('sl_Magazyn', 1),
  ('sl_GrupaTw', 0), ('sl_GrupaKh', 0), ('sl_CechaTw', 0), ('sl_CechaKh', 0), ('sl_Kategoria', 0), ('sl_PrzyczynaKorekty', 0),
  ('fl__Flagi', 0), ('pw_Pole', 0), ('pw_Dane', 0), ('pd_Podmiot', 1), ('pd_Uzytkownik', 1), ('pd_Sesja', 0),
  ('wy_Naglowek', 1), ('wy_Wzorzec', 4), ('wy_WzPowiazany', 0), ('wy_Plik', 0);
