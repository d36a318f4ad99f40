-- Billing tables of the program. Dates are 'yyyy-MM-dd'; TypeTiers as in the InfoCentre's TIERS.
CREATE TABLE IF NOT EXISTS CATEGORIE_PRESTATION (CodeOrganisme TEXT NOT NULL, CodeCategorie TEXT NOT NULL, Libelle TEXT, PRIMARY KEY (CodeOrganisme, CodeCategorie));

CREATE TABLE IF NOT EXISTS PRESTATION (
    IdPrestation INTEGER PRIMARY KEY, CodeOrganisme TEXT NOT NULL, CodePrestation TEXT NOT NULL, CodeCategorie TEXT,
    LibellePrestationForPrint TEXT, TypeSpecial TEXT);

-- VAT sectors: the VAT code printed and its rate (a fraction, 0.055 for 5.5 %).
CREATE TABLE IF NOT EXISTS TVA_SECTEUR (IdSecteurTva INTEGER PRIMARY KEY, CodeTva TEXT NOT NULL, TauxTva NUMERIC NOT NULL);

-- Tariffs; RefTypeSpecial 'CVOV' marks the CVO articles.
CREATE TABLE IF NOT EXISTS TARIF_ARTICLE (
    IdTarifArticle INTEGER PRIMARY KEY, CodeOrganisme TEXT NOT NULL, CodeGroupe TEXT NOT NULL, CodeReference TEXT NOT NULL,
    Libelle TEXT, MontantUnitHT NUMERIC NOT NULL, IdSecteurTva INTEGER REFERENCES TVA_SECTEUR (IdSecteurTva), RefTypeSpecial TEXT,
    DateDebut TEXT NOT NULL, DateFin TEXT);

CREATE VIEW IF NOT EXISTS V_TARIF_ARTICLE AS
SELECT t.*, v.CodeTva, COALESCE(v.TauxTva, 0) AS TauxTva FROM TARIF_ARTICLE t LEFT JOIN TVA_SECTEUR v ON v.IdSecteurTva = t.IdSecteurTva;

-- Direct-debit mandates: Numero/TypeTiers is the herd or tiers, NumeroDetenteur the holder who signed.
CREATE TABLE IF NOT EXISTS ADHESION_PREL_AUTO (
    IdAdhesion INTEGER PRIMARY KEY, Numero TEXT NOT NULL, TypeTiers INTEGER NOT NULL, NumeroDetenteur TEXT,
    CodeOrganisme TEXT NOT NULL, CodeCategorie TEXT NOT NULL, DateDebut TEXT NOT NULL, DateFin TEXT, NomBanque TEXT, Rib TEXT);

-- Order forms: UniqueId of the form and the model class (full name) that handles its orders.
CREATE TABLE IF NOT EXISTS BON_COMMANDE (IdBonCommande INTEGER PRIMARY KEY, UniqueId TEXT NOT NULL, NomClasse TEXT NOT NULL);

-- Orders; MoisCL is the milk-recording reference month ('00' none, 'B0' no date check).
CREATE TABLE IF NOT EXISTS COMMANDE (
    IdCommande INTEGER PRIMARY KEY AUTOINCREMENT, Annee INTEGER, Numero TEXT, TypeTiers INTEGER, IdPrestation INTEGER,
    CodeOrganisme TEXT, TypeFacture TEXT, TypePaiement TEXT, DateValeur TEXT, DateCreation TEXT, MoisCL TEXT, SecteurCL TEXT,
    IdBonCommande INTEGER REFERENCES BON_COMMANDE (IdBonCommande), CodeFabricant TEXT, MontantHT NUMERIC, MontantTva NUMERIC, MontantTtc NUMERIC);

CREATE TABLE IF NOT EXISTS CDE_ARTICLE (
    IdCdeArticle INTEGER PRIMARY KEY AUTOINCREMENT, IdCommande INTEGER NOT NULL REFERENCES COMMANDE (IdCommande),
    IdTarifArticle INTEGER, NombreElement NUMERIC NOT NULL, MontantHT NUMERIC, RangGroupe INTEGER, RangArticle INTEGER);

CREATE TABLE IF NOT EXISTS DEMANDE_FACTURATION (IdDemande INTEGER PRIMARY KEY, NumeroDemande INTEGER, DateValidation TEXT, DateReglement TEXT);

-- Invoices: TypeFacture 'F' invoice, 'P' direct debit, 'R' receipt; the postal block is the invoice's own.
CREATE TABLE IF NOT EXISTS FACTURE (
    IdFacture INTEGER PRIMARY KEY, IdCommande INTEGER, IdDemande INTEGER, IdAdhesion INTEGER, Annee INTEGER NOT NULL,
    Numero TEXT NOT NULL, TypeTiers INTEGER NOT NULL, IdPrestation INTEGER, CodeOrganisme TEXT, TypeFacture TEXT NOT NULL,
    NumeroOrdre INTEGER, NumeroTitre INTEGER, AnneeTitre INTEGER, DateCreation TEXT, DateLimitePaiement TEXT, DateMiseFacturation TEXT, Destinataire1 TEXT, AdresseSeule TEXT, CodePostal TEXT, Commune TEXT,
    TauxRemiseFacture NUMERIC NOT NULL DEFAULT 0, SecteurCL TEXT, MoisCL TEXT);

CREATE TABLE IF NOT EXISTS FACTURE_ARTICLE (
    IdFacture INTEGER NOT NULL REFERENCES FACTURE (IdFacture), Ligne INTEGER NOT NULL, IdTarifArticle INTEGER NOT NULL,
    NombreElement NUMERIC NOT NULL, MontantUnitBrutHT NUMERIC NOT NULL, Observations TEXT);

CREATE TABLE IF NOT EXISTS PAIEMENT (IdFacture INTEGER NOT NULL REFERENCES FACTURE (IdFacture), DatePaiement TEXT NOT NULL, TypePaiement TEXT, Montant NUMERIC);

-- Annual levies: one COTISATION row per levy invoice, with its lines; CodeEspece 'BO' or 'OC'. A levy whose CVO
-- debt was transferred to the A.T.M names the levy invoice of the transfer.
CREATE TABLE IF NOT EXISTS TYPE_COTISATION (
    IdTypeCotisation INTEGER PRIMARY KEY, CodeOrganisme TEXT, Campagne INTEGER NOT NULL, CodeEspece TEXT, CodeSousTypeCotisation TEXT,
    AvecArticleFacultatif INTEGER NOT NULL DEFAULT 0, NombreBovinsArrondi INTEGER NOT NULL DEFAULT 0, FranchiseRemboursementN98 INTEGER NOT NULL DEFAULT 0,
    TauxMinRemiseNotifElectronique NUMERIC NOT NULL DEFAULT 0, UtiliserDateMiseFacturation INTEGER NOT NULL DEFAULT 0);
-- CodeModeSelection: 'LB' herd register, 'SQ' movements, 'DTOC' sheep and goat census; SequenceCodeBarre: the barcode data.
CREATE TABLE IF NOT EXISTS COTISATION (
    IdFacture INTEGER PRIMARY KEY REFERENCES FACTURE (IdFacture), IdTypeCotisation INTEGER REFERENCES TYPE_COTISATION (IdTypeCotisation),
    IdFactureTransfertAtm INTEGER REFERENCES COTISATION (IdFacture), CodeModeSelection TEXT, SequenceCodeBarre TEXT NOT NULL DEFAULT '',
    NombreBovins NUMERIC NOT NULL DEFAULT 0, AvecNombreBovins INTEGER NOT NULL DEFAULT 0, AvecForfaitBovins INTEGER NOT NULL DEFAULT 0,
    AvecRemboursementN98 INTEGER NOT NULL DEFAULT 0, NombreRemboursementN98 INTEGER NOT NULL DEFAULT 0, NombreTotalN98 INTEGER NOT NULL DEFAULT 0,
    AdherantNotificationElectronique INTEGER NOT NULL DEFAULT 0, AvecRemiseNotifElectronique INTEGER NOT NULL DEFAULT 0,
    NombreMouvementElectronique INTEGER NOT NULL DEFAULT 0, NombreMouvementPapier INTEGER NOT NULL DEFAULT 0, NombreMouvementIgnore INTEGER NOT NULL DEFAULT 0,
    AvecFactBouclesN10 INTEGER NOT NULL DEFAULT 0, AvecFactBouclesR2Elec INTEGER NOT NULL DEFAULT 0, NombreBouclesN10 INTEGER NOT NULL DEFAULT 0,
    NombreBouclesR2Elec INTEGER NOT NULL DEFAULT 0, DateEditionLivreBovin TEXT, AvecForfaitCvoOC INTEGER NOT NULL DEFAULT 0, AnneeRecensementOC INTEGER,
    NombreDocumentCirculationOC INTEGER NOT NULL DEFAULT 0, OvinsLaitReproducteurs INTEGER NOT NULL DEFAULT 0, OvinsViandeReproducteurs INTEGER NOT NULL DEFAULT 0,
    OvinsEngraissesAnneePassee INTEGER NOT NULL DEFAULT 0, CaprinsLaitReproducteurs INTEGER NOT NULL DEFAULT 0, CaprinsViandeReproducteurs INTEGER NOT NULL DEFAULT 0,
    CaprinsEngraissesAnneePassee INTEGER NOT NULL DEFAULT 0, UbeOvinsReproducteurs NUMERIC NOT NULL DEFAULT 0, UbeOvinsEngraissement NUMERIC NOT NULL DEFAULT 0,
    UbeCaprinsReproducteurs NUMERIC NOT NULL DEFAULT 0, UbeCaprinsEngraissement NUMERIC NOT NULL DEFAULT 0);
-- Days left to pay after a reminder of each rank.
CREATE TABLE IF NOT EXISTS DELAI_PAIEMENT_RAPPEL (Rang INTEGER PRIMARY KEY, NombreJours INTEGER NOT NULL);
CREATE TABLE IF NOT EXISTS COTISATION_ARTICLE (
    IdFacture INTEGER NOT NULL REFERENCES COTISATION (IdFacture), CodeArticle TEXT NOT NULL, IdTarifArticle INTEGER NOT NULL,
    NombreElement NUMERIC NOT NULL, MontantUnitBrutHT NUMERIC NOT NULL, Observations TEXT, Selectionne INTEGER NOT NULL DEFAULT 1, Facultatif INTEGER NOT NULL DEFAULT 0);

-- Edition history: one entry per billing object and kind of document, one row per edition (rank 0) and reminder.
-- The edited object is TypeLien ('Facture', 'Commande', 'Adhesion', 'Tiers', or 'Cheptel' for the archived letters of a herd)
-- and IdLien (its id, or the tiers or herd number); Numero and TypeTiers are the tiers of the object.
CREATE TABLE IF NOT EXISTS EDIT_HISTO (
    IdEditHisto INTEGER PRIMARY KEY AUTOINCREMENT, TypeDocument INTEGER NOT NULL, CodeModele INTEGER, CodeOrganisme TEXT, Annee INTEGER,
    TypeLien TEXT NOT NULL, IdLien TEXT NOT NULL, Numero TEXT, TypeTiers INTEGER);
CREATE TABLE IF NOT EXISTS EDIT_HISTO_SUIVI (
    IdEditHisto INTEGER NOT NULL REFERENCES EDIT_HISTO (IdEditHisto), Rang INTEGER NOT NULL, DateHeureEdition TEXT NOT NULL, CodeReponse TEXT);

INSERT OR IGNORE INTO CATEGORIE_PRESTATION (CodeOrganisme, CodeCategorie, Libelle) VALUES ('CRAEL', 'CLAIT', 'Contrôle laitier');
