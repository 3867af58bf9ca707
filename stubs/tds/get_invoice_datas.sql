-- get_invoice_datas(@id int, @szamlaszam varchar): run by tds_stub.py for an RPC call of that name.
-- Each SELECT below is one result set: 1. header, 2. lines, 3. VAT summary per rate.

SELECT szamla.*, sajat.*,
    substr(sajat.csadoszam, 1, 8) AS cstaxpayerid,
    substr(sajat.csadoszam, 10, 1) AS cstaxvatcode,
    substr(sajat.csadoszam, -2) AS cstaxcountrycode,
    substr(szamla.cadoszam, 1, 8) AS cvtaxpayerid,
    substr(szamla.cadoszam, 10, 1) AS cvtaxvatcode,
    substr(szamla.cadoszam, -2) AS cvtaxcountrycode,
    CASE WHEN trim(szamla.cdeviza) = 'Ft' THEN 'HUF' ELSE szamla.cdeviza END AS currencycode,
    CASE WHEN trim(szamla.cdeviza) = 'Ft' THEN szamla.osszeg ELSE szamla.deviza END AS invoicegrossamount,
    szamla.osszeg AS invoicegrossamountHUF,
    szamla.aossz AS ftafa,
    CASE WHEN trim(szamla.cdeviza) = 'Ft' THEN szamla.osszeg - szamla.aossz
         ELSE szamla.deviza - szamla.devizaafa END AS invoicenetamount,
    szamla.osszeg - szamla.aossz AS invoicenetamountHUF,
    CASE WHEN trim(szamla.cdeviza) = 'Ft' THEN szamla.aossz ELSE szamla.devizaafa END AS invoicevatamount,
    szamla.aossz AS invoicevatamountHUF
FROM szamla CROSS JOIN sajat
WHERE szamla.id = @id AND szamla.csorszam = @szamlaszam;

SELECT tetel.*,
    round(afakulcs.kulcs / 100.0, 2) AS tetelkulcs,
    substr(tetel.mtetelnev, 1, 250) AS linedescription,
    tetel.nmenny AS mennyiseg,
    tetel.cegyseg AS egyseg,
    tetel.nertek AS lineNetAmountHUF,
    tetel.nafaertek AS lineVatAmountHUF,
    tetel.nfizet AS lineGrossAmountNormalHUF,
    CASE WHEN tetel.ccikksz = 'ELŐLEG' THEN 1 ELSE 0 END AS advanceindicator,
    1 AS lineexpressionindicator,
    nav_unit.navenum AS unitofmeasure
FROM szamla
JOIN tetel ON tetel.csorszam = szamla.csorszam
LEFT JOIN afakulcs ON afakulcs.id = tetel.nafa
LEFT JOIN egyseg ON egyseg.egyseg = tetel.cegyseg
LEFT JOIN nav_unit ON nav_unit.ertek = egyseg.nav_ertek
WHERE szamla.id = @id AND szamla.csorszam = @szamlaszam
ORDER BY tetel.nsorszam;

SELECT tetel.csorszam,
    afakulcs.navid AS nafa,
    sum(tetel.nertek) AS afaalap,
    sum(tetel.nafaertek) AS afaertek,
    sum(tetel.nfizet) AS nfizet,
    sum(tetel.nertek) AS vatratenetamounthuf,
    sum(tetel.nafaertek) AS vatratevatamounthuf,
    round(afakulcs.kulcs / 100.0, 2) AS kulcs,
    afakulcs.megnevezes
FROM szamla
JOIN tetel ON tetel.csorszam = szamla.csorszam
JOIN afakulcs ON afakulcs.id = tetel.nafa
WHERE szamla.id = @id AND szamla.csorszam = @szamlaszam
GROUP BY tetel.csorszam, afakulcs.id, afakulcs.navid, afakulcs.kulcs, afakulcs.megnevezes
ORDER BY afakulcs.kulcs DESC;
