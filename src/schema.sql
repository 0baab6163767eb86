-- Tables of the database Detail for the stand-in MariaDB server, with only the columns that the
-- entity classes map (both data contexts). Loaded into an empty database dbo. Text is utf8mb4
-- (NVarChar columns need Unicode).

CREATE TABLE Article (
  id BIGINT NOT NULL,
  idMod INT NOT NULL,
  idCoul INT NULL,
  ean VARCHAR(20) NULL,
  dernierPA DECIMAL(19,4) NOT NULL,
  PRIMARY KEY (id)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE Model (
  id INT NOT NULL,
  nom VARCHAR(100) NULL,
  idFourn INT NOT NULL,
  idCat INT NOT NULL,
  idSCat INT NOT NULL,
  image VARCHAR(255) NULL,
  PRIMARY KEY (id)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE Categorie (
  id INT NOT NULL,
  nom VARCHAR(50) NULL,
  PRIMARY KEY (id)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE SousCategorie (
  id INT NOT NULL,
  idCat INT NOT NULL,
  nom VARCHAR(50) NULL,
  PRIMARY KEY (id)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE couleur (
  id INT NOT NULL AUTO_INCREMENT,
  nom VARCHAR(255) NOT NULL,
  PRIMARY KEY (id)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE Critere (
  id INT NOT NULL,
  nom VARCHAR(50) NULL,
  PRIMARY KEY (id)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE Mod_Crit (
  idMod INT NOT NULL,
  idCrit INT NOT NULL,
  PRIMARY KEY (idMod, idCrit)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE Cat_Gri (
  idCat INT NOT NULL,
  idGri INT NOT NULL,
  PRIMARY KEY (idCat, idGri)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE Gri_Tail (
  idGri INT NOT NULL,
  idTail INT NOT NULL,
  rang INT NULL,
  PRIMARY KEY (idGri, idTail)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE PS_Model (
  idMod INT NOT NULL,
  condExt INT NOT NULL,
  minVisu INT NOT NULL,
  retraitC4 BOOLEAN NOT NULL,
  retraitC3 BOOLEAN NOT NULL,
  retraitC2 BOOLEAN NOT NULL,
  PRIMARY KEY (idMod)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE PS_Article (
  idArt BIGINT NOT NULL,
  colis VARCHAR(50) NULL,
  arretReassort BOOLEAN NOT NULL,
  arretReassortTempo BOOLEAN NOT NULL,
  dateArretTempo DATETIME NULL,
  dateRepriseTempo DATETIME NULL,
  PRIMARY KEY (idArt)
) DEFAULT CHARSET=utf8mb4;

-- type: 1 supplier, 2 store.
CREATE TABLE FournMag (
  id INT NOT NULL AUTO_INCREMENT,
  type INT NOT NULL,
  raison_sociale VARCHAR(100) NULL,
  initiales VARCHAR(10) NULL,
  remise DECIMAL(5,2) NULL,
  email VARCHAR(256) NULL,
  PRIMARY KEY (id)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE StockMag (
  idMag INT NOT NULL,
  idArt BIGINT NOT NULL,
  quantite DECIMAL(9,2) NOT NULL,
  prixVente DECIMAL(19,2) NOT NULL,
  prixAchatMoy DECIMAL(19,4) NOT NULL,
  pvSolde DECIMAL(19,2) NULL,
  PRIMARY KEY (idMag, idArt)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE StatVente (
  idMag INT NOT NULL,
  idArt BIGINT NOT NULL,
  date DATETIME NOT NULL,
  quantite DECIMAL(9,2) NOT NULL,
  montant DECIMAL(19,2) NOT NULL,
  PRIMARY KEY (idMag, idArt, date)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE StatAchat (
  idMag INT NOT NULL,
  idArt BIGINT NOT NULL,
  date DATETIME NOT NULL,
  quantite DECIMAL(9,2) NOT NULL,
  PRIMARY KEY (idMag, idArt, date)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE StatMag (
  idmag INT NOT NULL,
  date DATETIME NOT NULL,
  nbrPassage INT NULL,
  PRIMARY KEY (idmag, date)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE Commande (
  id INT NOT NULL AUTO_INCREMENT,
  idMag INT NOT NULL,
  idFourn INT NOT NULL,
  numero VARCHAR(10) NULL,
  dateCom DATETIME NOT NULL,
  dateLiv DATETIME NULL,
  dateRegl DATETIME NULL,
  obs VARCHAR(300) NULL,
  remise DECIMAL(5,2) NULL,
  etat TINYINT UNSIGNED NULL,
  client VARCHAR(15) NULL,
  comRetro DECIMAL(5,2) NULL,
  tempo BOOLEAN NOT NULL,
  prioritaire BOOLEAN NULL,
  PRIMARY KEY (id)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE LigneCom (
  id BIGINT NOT NULL AUTO_INCREMENT,
  idCom INT NOT NULL,
  idArt BIGINT NOT NULL,
  quantiteCom DECIMAL(9,2) NOT NULL,
  quantiteRest DECIMAL(9,2) NOT NULL,
  prixAchat DECIMAL(19,4) NOT NULL,
  prixVente DECIMAL(19,2) NOT NULL,
  prixAchatExpediteur DECIMAL(19,4) NULL,
  PRIMARY KEY (id)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE LivraisonRetour (
  id INT NOT NULL AUTO_INCREMENT,
  idCom INT NULL,
  PRIMARY KEY (id)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE LigneLivr (
  id BIGINT NOT NULL AUTO_INCREMENT,
  idLivr INT NOT NULL,
  idArt BIGINT NOT NULL,
  quantite DECIMAL(9,2) NOT NULL,
  prixAchat DECIMAL(19,2) NOT NULL,
  prixVente DECIMAL(19,2) NOT NULL,
  prixAchatExpediteur DECIMAL(19,2) NULL,
  lot VARCHAR(50) NULL,
  dateLimiteUtilisation CHAR(10) NULL,
  PRIMARY KEY (id)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE Caisse (
  id INT NOT NULL AUTO_INCREMENT,
  idMag INT NOT NULL,
  date DATETIME NOT NULL,
  closed BOOLEAN NOT NULL,
  closedTime DATETIME NULL,
  commentaire VARCHAR(250) NULL,
  fondCaisse DECIMAL(19,2) NOT NULL,
  empreinte VARCHAR(256) NOT NULL,
  PRIMARY KEY (id)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE Passage (
  idCaisse INT NOT NULL,
  heure DATETIME NOT NULL,
  cnt INT NOT NULL,
  PRIMARY KEY (idCaisse, heure)
) DEFAULT CHARSET=utf8mb4;

-- idFidel: the loyalty card, 0 for a sale without card.
CREATE TABLE Ticket (
  id INT NOT NULL AUTO_INCREMENT,
  idCaisse INT NOT NULL,
  idFidel INT NOT NULL,
  PRIMARY KEY (id)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE CarteFidel (
  id INT NOT NULL AUTO_INCREMENT,
  idMag INT NOT NULL,
  dateCreation DATETIME NOT NULL,
  email VARCHAR(100) NOT NULL,
  mobile VARCHAR(20) NOT NULL,
  cp VARCHAR(10) NOT NULL,
  isMailOptOut BOOLEAN NOT NULL,
  isOptOut BOOLEAN NOT NULL,
  moisNaiss INT NULL,
  PRIMARY KEY (id)
) DEFAULT CHARSET=utf8mb4;
