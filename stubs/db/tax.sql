-- tax.mdb (ini ITAX/PATH folder): iTax's tax-audit items (D_Type BS_4 balance sheet, PL_4 profit
-- and loss), Descr1..Descr4 by indent level.
CREATE TABLE TaxAudit (D_Type TEXT COLLATE NOCASE, PSLNO REAL, SLNO REAL, Descr1 TEXT COLLATE NOCASE,
  Descr2 TEXT COLLATE NOCASE, Descr3 TEXT COLLATE NOCASE, Descr4 TEXT COLLATE NOCASE);
