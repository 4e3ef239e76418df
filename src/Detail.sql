-- The tables of the Detail database, as the program reads them.
CREATE TABLE dbo.Caisse (id INT NOT NULL PRIMARY KEY, idMag INT NOT NULL, date DATETIME NOT NULL, fondCaisse DECIMAL(19,2) NOT NULL, closed BIT NOT NULL, closedTime DATETIME, commentaire VARCHAR(250));
CREATE TABLE dbo.Ticket (id INT NOT NULL PRIMARY KEY, idCaisse INT NOT NULL, heure DATETIME NOT NULL);
CREATE TABLE dbo.TicketLigne (id INT NOT NULL PRIMARY KEY, idTicket INT NOT NULL, idArticle INT, quantite INT NOT NULL, pVente DECIMAL(19,2) NOT NULL, remise DECIMAL(19,2));
CREATE TABLE dbo.TicketReglement (id INT NOT NULL PRIMARY KEY, idTicket INT NOT NULL, montant DECIMAL(19,2) NOT NULL);
CREATE TABLE dbo.Article (id INT NOT NULL PRIMARY KEY, codeB_EAN VARCHAR(50));
