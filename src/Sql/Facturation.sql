-- Billing tables of the program. Dates are 'yyyy-MM-dd'; TypeTiers as in the InfoCentre's TIERS.
CREATE TABLE IF NOT EXISTS CATEGORIE_PRESTATION (CodeOrganisme TEXT NOT NULL, CodeCategorie TEXT NOT NULL, Libelle TEXT, PRIMARY KEY (CodeOrganisme, CodeCategorie));

CREATE TABLE IF NOT EXISTS PRESTATION (
    IdPrestation INTEGER PRIMARY KEY, CodeOrganisme TEXT NOT NULL, CodePrestation TEXT NOT NULL, CodeCategorie TEXT,
    LibellePrestationForPrint TEXT, TypeSpecial TEXT);

CREATE TABLE IF NOT EXISTS TARIF_ARTICLE (
    IdTarifArticle INTEGER PRIMARY KEY, CodeOrganisme TEXT NOT NULL, CodeGroupe TEXT NOT NULL, CodeReference TEXT NOT NULL,
    Libelle TEXT, MontantUnitHT NUMERIC NOT NULL, TauxTva NUMERIC NOT NULL DEFAULT 0, DateDebut TEXT NOT NULL, DateFin TEXT);

-- Direct-debit mandates: Numero/TypeTiers is the herd or tiers, NumeroDetenteur the holder who signed.
CREATE TABLE IF NOT EXISTS ADHESION_PREL_AUTO (
    IdAdhesion INTEGER PRIMARY KEY, Numero TEXT NOT NULL, TypeTiers INTEGER NOT NULL, NumeroDetenteur TEXT,
    CodeOrganisme TEXT NOT NULL, CodeCategorie TEXT NOT NULL, DateDebut TEXT NOT NULL, DateFin TEXT);

CREATE TABLE IF NOT EXISTS COMMANDE (
    IdCommande INTEGER PRIMARY KEY AUTOINCREMENT, Annee INTEGER, Numero TEXT, TypeTiers INTEGER, IdPrestation INTEGER,
    CodeOrganisme TEXT, TypeFacture TEXT, TypePaiement TEXT, DateValeur TEXT, DateCreation TEXT,
    MontantHT NUMERIC, MontantTva NUMERIC, MontantTtc NUMERIC);

CREATE TABLE IF NOT EXISTS CDE_ARTICLE (
    IdCdeArticle INTEGER PRIMARY KEY AUTOINCREMENT, IdCommande INTEGER NOT NULL REFERENCES COMMANDE (IdCommande),
    IdTarifArticle INTEGER, NombreElement NUMERIC NOT NULL, MontantHT NUMERIC);

INSERT OR IGNORE INTO CATEGORIE_PRESTATION (CodeOrganisme, CodeCategorie, Libelle) VALUES ('CRAEL', 'CLAIT', 'Contrôle laitier');
