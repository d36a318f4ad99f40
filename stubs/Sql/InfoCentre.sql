-- InfoCentre tables read by the stand-ins of the maker's libraries (stubs/). Dates are 'yyyy-MM-dd'.
CREATE TABLE IF NOT EXISTS ORGANISME (CodeOrganisme TEXT PRIMARY KEY, Libelle TEXT);

-- Bank details of an organisation's accounting, from a date.
CREATE TABLE IF NOT EXISTS OPTIONS_COMPTABILITE (CodeOrganisme TEXT NOT NULL, DateDebut TEXT NOT NULL, Iban TEXT, Bic TEXT);

-- One row per holder period of a tiers (TypeTiers 1: the breeders billed; other values: other kinds of tiers).
CREATE TABLE IF NOT EXISTS TIERS (
    Numero TEXT NOT NULL, TypeTiers INTEGER NOT NULL, NumeroDetenteur TEXT,
    DateDebutActivite TEXT NOT NULL, DateFinActivite TEXT,
    Destinataire1 TEXT, AdresseSeule TEXT, CodePostal TEXT, Commune TEXT, CodeOctagri TEXT, NombreBovins INTEGER,
    Telephone1 TEXT, Telephone2 TEXT, Fax TEXT, Mail TEXT,
    PRIMARY KEY (Numero, TypeTiers, DateDebutActivite));

-- TypeAdresse 'COURRIER' (mail) or 'FACTURATION' (billing).
CREATE TABLE IF NOT EXISTS ADRESSE (
    Numero TEXT NOT NULL, TypeTiers INTEGER NOT NULL, TypeAdresse TEXT NOT NULL,
    Destinataire1 TEXT, AdresseSeule TEXT, CodePostal TEXT, Commune TEXT);

-- Productions of a herd by species ('B' bovine, 'P' pig, ...).
CREATE TABLE IF NOT EXISTS CHEPTEL_PRODUCTION (NumeroCheptel TEXT NOT NULL, CodeEspece TEXT NOT NULL, DateDebut TEXT NOT NULL, DateFin TEXT);

-- Sites of a herd by species ('P' pig sites, with their marking indicative PaysEntite NumEntite).
CREATE TABLE IF NOT EXISTS CHEPTEL_ENTITE (NumeroCheptel TEXT NOT NULL, CodeEspece TEXT NOT NULL, PaysEntite TEXT, NumEntite TEXT, DateDebut TEXT NOT NULL, DateFin TEXT);

-- Indicatives of a herd by species ('OC' sheep and goats).
CREATE TABLE IF NOT EXISTS CHEPTEL_INDICATIF (NumeroCheptel TEXT NOT NULL, CodeEspece TEXT NOT NULL, NumIndicatif TEXT NOT NULL, DateDebut TEXT NOT NULL, DateFin TEXT);

-- Documents of the herd register service ('LIVRE_BOVIN': the bovine register of a year).
CREATE TABLE IF NOT EXISTS HISTO_ARSOE_EDIT (NumeroCheptel TEXT NOT NULL, TypeEdition TEXT NOT NULL, Annee INTEGER, DateEdition TEXT, NombrePages INTEGER, Complet INTEGER NOT NULL DEFAULT 1);

-- Livestock units of a herd's bovines over a year.
CREATE TABLE IF NOT EXISTS CALCUL_UBE (
    NumeroCheptel TEXT NOT NULL, Annee INTEGER NOT NULL, NombreJoursVache INTEGER, NombreJoursGenisse INTEGER, NombreJoursMale INTEGER,
    UbeVache NUMERIC, UbeAutresBovins NUMERIC);

-- Services a herd adheres to ('ECB', 'CL', 'CPV').
CREATE TABLE IF NOT EXISTS ADHESION_SERVICE (NumeroCheptel TEXT NOT NULL, CodeService TEXT NOT NULL, DateDebut TEXT NOT NULL, DateFin TEXT);

CREATE TABLE IF NOT EXISTS TYPE_COMPLEMENT_CHEPTEL (Code TEXT NOT NULL, CodeOrganisme TEXT NOT NULL, Libelle TEXT, PRIMARY KEY (Code, CodeOrganisme));
CREATE TABLE IF NOT EXISTS CHEPTEL_COMPLEMENT (NumeroCheptel TEXT NOT NULL, Code TEXT NOT NULL, CodeOrganisme TEXT NOT NULL, DateDebut TEXT NOT NULL, DateFin TEXT);

-- Milk recording: protocols (recognised from the raw contract fields), advisory types and the yearly service card.
CREATE TABLE IF NOT EXISTS TYPE_PROTOCOLE_PESEE_CL (
    Code INTEGER NOT NULL, Libelle TEXT NOT NULL,
    ResponsableMesure TEXT, CodeNombreTraiteObserve TEXT, FrequencePassage TEXT, PresenceRobot INTEGER);
CREATE TABLE IF NOT EXISTS TYPE_CONSEIL_CL (Code INTEGER PRIMARY KEY, Libelle TEXT NOT NULL, NombrePassages INTEGER);
CREATE TABLE IF NOT EXISTS CARTE_SERVICE_CL (Annee INTEGER NOT NULL, Nature TEXT NOT NULL, Code INTEGER NOT NULL);

CREATE TABLE IF NOT EXISTS CL_UL (
    NumeroCheptel TEXT PRIMARY KEY, TypeAdhesion INTEGER, LibelleTypeAdhesion TEXT,
    NombrePassage INTEGER, CodeNombreTraiteObserve TEXT, NumSecteur TEXT);

CREATE TABLE IF NOT EXISTS CONTRAT_PESEE_CL (
    IdContrat INTEGER PRIMARY KEY, NumeroCheptel TEXT NOT NULL, DateDebutContrat TEXT NOT NULL, DateFinContrat TEXT,
    Secteur TEXT, ResponsableMesure TEXT, CodeNombreTraiteObserve TEXT, FrequencePassage TEXT, PresenceRobot INTEGER NOT NULL DEFAULT 0);

CREATE VIEW IF NOT EXISTS V_CONTRAT_PESEE_CL AS
SELECT c.*, COALESCE(p.Code, 0) AS TypeProtocole, p.Libelle AS LibelleTypeProtocole
FROM CONTRAT_PESEE_CL c
LEFT JOIN TYPE_PROTOCOLE_PESEE_CL p ON p.ResponsableMesure = c.ResponsableMesure AND p.CodeNombreTraiteObserve = c.CodeNombreTraiteObserve
    AND p.FrequencePassage = c.FrequencePassage AND p.PresenceRobot = c.PresenceRobot;

-- Electronic tags ordered for a herd (TypeBoucle 'N10' or 'R2ELEC').
CREATE TABLE IF NOT EXISTS BOUCLE_ELEC (NumeroCheptel TEXT NOT NULL, NumeroBoucle TEXT NOT NULL, TypeBoucle TEXT, DateCommande TEXT NOT NULL);

CREATE TABLE IF NOT EXISTS SECTEUR_CL (NumeroSecteur TEXT PRIMARY KEY, NomControleur TEXT);

CREATE TABLE IF NOT EXISTS REFLET_CL (NumeroCheptel TEXT NOT NULL, DateControle TEXT NOT NULL, NombreVachesPresentes INTEGER NOT NULL);

INSERT OR IGNORE INTO ORGANISME (CodeOrganisme, Libelle) VALUES ('CRAEL', 'Service élevage'), ('ALSVO', 'Section avicole'), ('GDSAL', 'Défense sanitaire');
INSERT OR IGNORE INTO TYPE_COMPLEMENT_CHEPTEL (Code, CodeOrganisme, Libelle) VALUES
    ('FACL_BAXCO', 'CRAEL', 'Exonération de la cotisation de base CL'),
    ('FACL_BADCO', 'CRAEL', 'Demi-cotisation de base CL'),
    ('FACL_PRXLO', 'CRAEL', 'Exonération de la location du préleveur robot'),
    ('FACL_DPRLO', 'CRAEL', 'Demi-location du préleveur robot');
