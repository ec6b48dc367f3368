-- ElretoYedek: the schema of the program's seed database.
--
-- The build (Elreto.vbproj, target "ElretoYedek") runs this file through sqlite3 into
-- obj/ElretoYedek.db and embeds that file as the resource ElretoYedek. On first run
-- CreateSQLiteDatabase (MainFrm.CreateDatabase.vb) writes it out as Elreto.db, and at every start
-- CheckDataBase (MainFrm.CheckDataBase.vb) writes it out as ElretoEmpty.db and compares its columns with
-- those of the live Elreto.db, rebuilding the live file on any difference.
--
-- The seed holds tables only, no rows: no licence code (kod) and no user (TC).
--
-- Every table and column is one the program reads or writes through the local SQLite
-- connection (Connection / ConnectionYedek). The central server's tables (getlisanskey,
-- ugeneral, olay, and the server's own kod), reached through GetResultFromElreto or
-- ConnectionWeb, are not here. The local kod table shares the server table's name and some of
-- its columns.
--
-- Conventions:
--   * Column names are spelled as the code writes them, Turkish letters included. SQLite
--     matches names case-insensitively, so "tc"/"TC", "taraf"/"Taraf", "tcMe"/"tcme",
--     "evrakTypes"/"evraktypes" and "gGEvrakId"/"ggEvrakId" all reach the same table or column.
--   * Text columns default to ''. The code reads many of them straight into String variables
--     or String parameters (Isim = rd("isim"), ReplaceStr(rd("adres"), ...), CheckDataBase's
--     ReplaceStr(rd(col), ...)), where a NULL (DBNull) raises an InvalidCastException.
--   * Dates are kept as text in the code's own formats ("dd.MM.yyyy" or
--     "dd.MM.yyyy HH:mm:ss"; "31.12.3000" means "no date").
--   * Yes/no flags that the code compares with True (rd("son") = True) are declared BOOLEAN
--     (NUMERIC affinity). System.Data.SQLite then returns them as Boolean; an INTEGER column
--     would come back as Int64 1, which Visual Basic does not consider equal to True (-1).
--     The code writes them as True/False or 1/0, which SQLite stores as 1/0.
--   * Keys: several writers insert first and, when the insert raises an error, update the
--     existing row instead (TC, Taraf, Talep, Reddiyat, Ozet, Komisyon, Istatistik). That only
--     works if the insert fails on a duplicate, so those tables carry the key the fallback
--     update uses. Savcılar and ptt get a key so that their unconditional inserts do not pile
--     up duplicates; Dosya gets one so that each user's case, by its portal id, is stored
--     once.
--     Every such insert runs under On Error Resume Next, so a refused duplicate is harmless.
--     No other index is needed by the code.


-- Users of the program (uzlaştırmacı), one row per identity number.
-- Read at start-up (MainFrm.Loading.vb), on user change (MainFrm.DosyaFields.vb), when connecting
-- (MainFrm.ConnectPortal.vb); signature read by MainFrm.CreateTIF.vb, written by ImzaFrm.vb.
CREATE TABLE TC (
    tcme        TEXT PRIMARY KEY,       -- identity number (T.C. kimlik no)
    isim        TEXT DEFAULT '',        -- name
    sicil       TEXT DEFAULT '',        -- registration number
    adres       TEXT DEFAULT '',        -- own address (for letters)
    telefon     TEXT DEFAULT '',        -- own phone
    parola      TEXT DEFAULT '',        -- encrypted program password ("'" stored as "<#>")
    eparola     TEXT DEFAULT '',        -- encrypted portal password, kept when hatırla is set
    hatırla     BOOLEAN DEFAULT 0,      -- "remember password"
    son         BOOLEAN DEFAULT 0,      -- the user selected last
    showalert   BOOLEAN DEFAULT 1,      -- show the "complete your details" reminder
    imza        BLOB,                   -- signature image (bitmap bytes)
    foto        BLOB,                   -- profile photo (image bytes)
    aktif       TEXT DEFAULT '',        -- "AKTİF" / "PASİF" (text of cmbDurum)
    tarih       TEXT DEFAULT '',        -- date text of that status
    defaultdoc  TEXT DEFAULT ''         -- chosen word processor for DOCX output
);

-- Licence code of this installation (one row). Dates as "dd.MM.yyyy HH:mm:ss" text.
-- Read by InitLisansDurum (MainFrm.InitLisansDurum.vb) and Loading (MainFrm.Loading.vb).
CREATE TABLE kod (
    kod          TEXT PRIMARY KEY,      -- licence code
    ilkzaman     TEXT DEFAULT '',       -- first run
    lisanszaman  TEXT DEFAULT '',       -- licence date ("31.12.3000 23:59:59" = none)
    tc           TEXT DEFAULT '',       -- owner's identity number
    lisans       INTEGER DEFAULT 0,     -- 1 licensed, 0 not (read with CBool)
    zaman        TEXT DEFAULT '',       -- last change
    kaynak       TEXT DEFAULT ''        -- "MERKEZ" or "ADALET"
);

-- Prosecutors offered in the savcı combo box, per user.
-- Inserted by MainFrm.GetSavciName.vb and MainFrm.CheckChanges.vb, listed by MainFrm.Loading.vb.
CREATE TABLE Savcılar (
    tcme   TEXT DEFAULT '',
    savcı  TEXT DEFAULT '',
    UNIQUE (tcme, savcı)
);

-- Cases (dosya) of each user. The case list (DosyaList) is bound to "select * from Dosya"
-- (MainFrm.AddDosyaTarafData.vb), so grid cell names are column names.
CREATE TABLE Dosya (
    tcme                        TEXT DEFAULT '',
    dosyaId                     TEXT DEFAULT '',   -- portal case id
    esasNo                      TEXT DEFAULT '',   -- conciliation number (portal "dosyaNo")
    dosyaNo                     TEXT DEFAULT '',   -- no code fills or reads it; the portal's dosyaNo is kept in esasNo
    kayitNo                     TEXT DEFAULT '',
    birimAdi                    TEXT DEFAULT '',
    dosyaTurKod                 TEXT DEFAULT '',
    dosyaTurAd                  TEXT DEFAULT '',
    dosyaAcilisTarihi           TEXT DEFAULT '',
    dosyaDurumu                 TEXT DEFAULT '',   -- "AÇIK" / "KAPALI"
    uzlastirmaciDosyaDurumu     TEXT DEFAULT '',
    uzlastirmaciDosyaDurumKod   TEXT DEFAULT '',
    gorevlendirmeTarihi         TEXT DEFAULT '',   -- "dd.MM.yyyy HH:mm:ss"; sorted on in MainFrm.AddDosyaTarafData.vb
    gorevOnayRedTarihi          TEXT DEFAULT '',
    gorevlendirmeSuresi         TEXT DEFAULT '',   -- days, as received (read with Val)
    ekSure                      TEXT DEFAULT '',   -- extra days, as received (read with Val)
    ekSureTarihi                TEXT DEFAULT '',
    isSarfKarariYazildi         TEXT DEFAULT '',
    sarfKarari                  TEXT DEFAULT '',   -- shown by DosyaList.vb; no code fills it
    taraflar                    TEXT DEFAULT '',
    sorusturmaNo                TEXT DEFAULT '',
    sorusturmaBirim             TEXT DEFAULT '',
    mahkeme                     TEXT DEFAULT '',
    mahkemeNo                   TEXT DEFAULT '',
    suç                         TEXT DEFAULT '',
    suçtarihi                   TEXT DEFAULT '',
    suçyeri                     TEXT DEFAULT '',
    savcı                       TEXT DEFAULT '',
    gönderensavcı               TEXT DEFAULT '',
    göndermekararı              TEXT DEFAULT '',   -- cached text of the referral decision
    görevlendirmetutanağı       TEXT DEFAULT '',   -- cached text of the assignment record
    iddianame                   TEXT DEFAULT '',   -- cached text of the indictment
    raporTarihi                 TEXT DEFAULT '',
    raporSonuc                  INTEGER DEFAULT 0, -- index into txtSonuç (0 = not set, 1..6)
    notlar                      TEXT DEFAULT '',
    evrakQueryId                TEXT DEFAULT '',
    evrakResponse               TEXT DEFAULT '',   -- portal document list ("'" stored as "<apos>")
    evraktypes                  TEXT DEFAULT '',
    UNIQUE (tcme, dosyaId)
);

-- Parties (taraf) of each case. The party list (TarafList) is bound to
-- "select * from Taraf" (MainFrm.AddDosyaTarafData.vb). Lists inside a field are separated by "<~>",
-- sub-fields by "<#>".
CREATE TABLE Taraf (
    tcme               TEXT DEFAULT '',
    dosyaId            TEXT DEFAULT '',
    ilkKisiKurumNo     TEXT DEFAULT '',
    guncelKisiKurumNo  TEXT DEFAULT '',
    kisiMiKurumMu      TEXT DEFAULT '',
    tcNo               TEXT DEFAULT '',
    adi                TEXT DEFAULT '',
    soyadi             TEXT DEFAULT '',
    kisiKurumAdi       TEXT DEFAULT '',
    tarafSifati        TEXT DEFAULT '',
    bilgi              TEXT DEFAULT '',
    baba               TEXT DEFAULT '',
    ana                TEXT DEFAULT '',
    doğumyeri          TEXT DEFAULT '',
    doğumtarihi        TEXT DEFAULT '',
    adres              TEXT DEFAULT '',
    adresyeni          TEXT DEFAULT '',
    telefon            TEXT DEFAULT '',
    telefonyeni        TEXT DEFAULT '',
    belgeadres         TEXT DEFAULT '',
    belgetelefon       TEXT DEFAULT '',
    cezaevi            TEXT DEFAULT '',
    vasi               TEXT DEFAULT '',
    temsilci           TEXT DEFAULT '',
    vekil              TEXT DEFAULT '',
    UNIQUE (tcme, dosyaId, guncelKisiKurumNo)
);

-- Requests (talep) of each case; talepevrak holds "name=value" pairs joined by "<^>".
-- Written by GüncelleTalep (MainFrm.GuncelleTarafTalep.vb), read by MainFrm.AddOzetIstatistikDurumTalepData.vb.
CREATE TABLE Talep (
    tcme        TEXT DEFAULT '',
    dosyaId     TEXT DEFAULT '',
    ggEvrakId   TEXT DEFAULT '',           -- sorted with CAST(ggEvrakId AS INTEGER)
    talepevrak  TEXT DEFAULT '',
    UNIQUE (tcme, dosyaId, ggEvrakId)
);

-- Fee payments (reddiyat) per user. Amounts are kept as the portal's text and summed with
-- CSng (MainFrm.AddReddiyatKomisyonData.vb). Written by GüncelleReddiyat (MainFrm.GuncelleReddiyatOzet.vb).
CREATE TABLE Reddiyat (
    tcme             TEXT DEFAULT '',
    dosyaNo          TEXT DEFAULT '',
    birimAdi         TEXT DEFAULT '',
    masraf           TEXT DEFAULT '',
    ucret            TEXT DEFAULT '',
    toplamMiktar     TEXT DEFAULT '',
    yatirilanMiktar  TEXT DEFAULT '',
    gelirVergisi     TEXT DEFAULT '',
    damgaVergisi     TEXT DEFAULT '',
    ggEvrakId        TEXT DEFAULT '',
    aciklama         TEXT DEFAULT '',
    UNIQUE (tcme, dosyaNo, ggEvrakId)
);

-- Assignment summary per user: lines of "Tc=Adsoyad=meslekok=TCkayit=Durum".
-- Written by GüncelleOzet (MainFrm.GuncelleReddiyatOzet.vb), read by AddOzetData (MainFrm.AddOzetIstatistikDurumTalepData.vb).
CREATE TABLE Ozet (
    tcme  TEXT PRIMARY KEY,
    veri  TEXT DEFAULT ''
);

-- Commission score per user: "puan=ortalama=adet=tarih".
-- Written by GüncelleDurum (MainFrm.GuncelleDurum.vb), read by MainFrm.AddReddiyatKomisyonData.vb.
CREATE TABLE Komisyon (
    tcme  TEXT PRIMARY KEY,
    veri  TEXT DEFAULT ''
);

-- Case statistics per user and year: lines of "label=count".
-- Written by GüncelleIstatistik (MainFrm.GuncelleIstatistik.vb), read by AddIstatistikData (MainFrm.AddOzetIstatistikDurumTalepData.vb).
CREATE TABLE Istatistik (
    tcme  TEXT DEFAULT '',
    yıl   INTEGER,                         -- year, e.g. 2024 (compared as a number)
    veri  TEXT DEFAULT '',
    PRIMARY KEY (tcme, yıl)
);

-- PTT (post) tracking numbers found in downloaded documents, by document id.
-- Read and written by MainFrm.RowMouseEnter.vb, .EvrakTreeSelect.vb, .WhatsApp.vb, .PTT.vb.
CREATE TABLE ptt (
    eid      TEXT PRIMARY KEY,             -- document (evrak) id
    takipno  TEXT DEFAULT ''               -- PTT tracking number
);
