-- Columns the Optima stand-in (stubs/Optima) writes beyond the company schema of 20_company.sql:
-- the address of a contractor that JK_OPT_Odszukaj_Kontrahenta creates (CDNHeal.Kontrahent).
-- Applied to the company template and to every company database made from it.
\connect jk_company
ALTER TABLE CDN.Kontrahenci ADD COLUMN IF NOT EXISTS Knt_Miasto citext, ADD COLUMN IF NOT EXISTS Knt_Ulica citext, ADD COLUMN IF NOT EXISTS Knt_KodPocztowy citext;
\connect cdn_demo
ALTER TABLE CDN.Kontrahenci ADD COLUMN IF NOT EXISTS Knt_Miasto citext, ADD COLUMN IF NOT EXISTS Knt_Ulica citext, ADD COLUMN IF NOT EXISTS Knt_KodPocztowy citext;
\connect cdn_demo2
ALTER TABLE CDN.Kontrahenci ADD COLUMN IF NOT EXISTS Knt_Miasto citext, ADD COLUMN IF NOT EXISTS Knt_Ulica citext, ADD COLUMN IF NOT EXISTS Knt_KodPocztowy citext;
