-- Esquema y filas de ejemplo de la base del punto de venta para stubs/SqlServer (SQLite).
-- Sólo las tablas y columnas que lee el código (AccesoSql.vb, ControlLicencias.vb).
CREATE TABLE Ticket (BusinessDay DATETIME);
INSERT INTO Ticket (BusinessDay) VALUES ('2024-03-04 00:00:00'), ('2024-03-04 00:00:00'), ('2024-03-05 00:00:00'),
    ('2024-03-06 00:00:00');

CREATE TABLE PurchaseInvoice (Date DATETIME);
INSERT INTO PurchaseInvoice (Date) VALUES ('2024-03-05 00:00:00');

-- Un cierre de caja por día; CloseDate es la hora en que se cerró.
CREATE TABLE SystemCloseOut (BusinessDay DATETIME, CloseDate DATETIME);
INSERT INTO SystemCloseOut (BusinessDay, CloseDate) VALUES ('2024-03-04 00:00:00', '2024-03-04 23:30:00'),
    ('2024-03-05 00:00:00', '2024-03-05 23:30:00'), ('2024-03-06 00:00:00', '2024-03-06 23:30:00');

-- DocumentType con los valores de TipoDocumetoEnAgora (0 BasicInvoice, 1 StandardInvoice, 3 BasicRefund, 4 StandardRefund).
CREATE TABLE Serie (Id INT, Name NVARCHAR(20), DocumentType INT);
INSERT INTO Serie (Id, Name, DocumentType) VALUES (1, 'T1', 0), (2, 'R1', 3), (3, 'F1', 1), (4, 'A1', 4);
