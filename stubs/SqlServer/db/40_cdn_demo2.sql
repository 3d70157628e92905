-- Stand-in for a second Comarch Optima company database CDN_Demo2 on SQL Server (SQL Server
-- stand-in, stubs/SqlServer): the company template with the same products, two of them still
-- under older names and descriptions, so that "update products in other databases" has work.
\connect postgres
CREATE DATABASE cdn_demo2 TEMPLATE jk_company;
\connect cdn_demo2

UPDATE CDN.Towary SET Twr_Nazwa = 'Kawa Arabica 1kg ziarno', Twr_Opis = NULL WHERE Twr_Kod = 'KAWA-ARAB-1KG';
UPDATE CDN.Towary SET Twr_Nazwa = 'Papier A4 80g', Twr_Opis = 'ryza' WHERE Twr_Kod = 'PAPIER-A4-80';
