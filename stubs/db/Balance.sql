-- Balance.mdb (ini ITAX/PATH folder): amounts brought into iTax, one row an item
-- (code = iTax code, type, amt1 = item number, name8 = amount or answer, amt2 = SpInc, name7 = status).
CREATE TABLE JALRIVIAGeneral (code TEXT COLLATE NOCASE, type TEXT COLLATE NOCASE,
  name1 TEXT COLLATE NOCASE, name7 TEXT COLLATE NOCASE, name8 TEXT COLLATE NOCASE, amt1 REAL, amt2 REAL);
