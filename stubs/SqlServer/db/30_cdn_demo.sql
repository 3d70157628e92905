-- Stand-in for Comarch Optima's sample company database CDN_Demo on SQL Server (SQL Server
-- stand-in, stubs/SqlServer): the company template plus one approved purchase order (ZD)
-- from the supplier HURTPOL with 3 lines.
\connect postgres
CREATE DATABASE cdn_demo TEMPLATE jk_company;
\connect cdn_demo

INSERT INTO CDN.TraNag (TrN_TrNID, TrN_TypDokumentu, TrN_Rodzaj, TrN_DDfId, TrN_NumerNr, TrN_NumerPelny, TrN_NumerObcy,
                        TrN_DataDok, TrN_DataWys, TrN_DataOpe, TrN_Termin, TrN_PodID, TrN_OdbID, TrN_MagZrdId, TrN_Bufor, TrN_TypNB,
                        TrN_Waluta, TrN_FPlId, TrN_RazemNetto, TrN_RazemVAT, TrN_RazemBrutto, TrN_RazemNettoWal, TrN_RazemBruttoWal,
                        TrN_ZwroconoCalaIlosc) VALUES
    (1, 309, 309000, 2, 1, 'ZD/1/2025', '', '2025-11-20', '2025-11-20', '2025-11-20', '2025-12-04', 2, 2, 1, 0, 1,
     'PLN', 2, 709.00, 102.95, 811.95, 709.00, 811.95, 0);

INSERT INTO CDN.TraElem (TrE_TrNId, TrE_Lp, TrE_TwrId, TrE_TwrKod, TrE_TwrNazwa, TrE_TwrEAN, TrE_TwrNumerKat, TrE_TwrKodDostawcy,
                         TrE_TwrOpis, TrE_JM, TrE_Ilosc, TrE_IloscJM, TrE_CenaW, TrE_CenaT, TrE_Stawka, TrE_Flaga,
                         TrE_WartoscNetto, TrE_WartoscBrutto, TrE_Waluta) VALUES
    (1, 1, 1, 'KAWA-ARAB-1KG', 'Kawa ziarnista Arabica 1 kg', '5901234123457', 'KA-1000', 'HP-10231', 'Kawa palona ziarnista, 100% Arabica',
     'SZT', 6, 6, 62.50, 62.50, 23, 2, 375.00, 461.25, 'PLN'),
    (1, 2, 2, 'HERB-CZARNA-100', 'Herbata czarna ekspresowa 100 torebek', '5901234123464', 'HE-100', 'HP-10877', '',
     'SZT', 20, 20, 9.80, 9.80, 5, 2, 196.00, 205.80, 'PLN'),
    (1, 3, 4, 'WODA-NGAZ-15', 'Woda mineralna niegazowana 1,5 l', '5905550001024', 'WM-15N', 'HP-30450', '',
     'SZT', 120, 120, 1.15, 1.15, 5, 2, 138.00, 144.90, 'PLN');

SELECT public.jk_fix_identities();
