-- Company.mdb (ini ITAX/PATH folder): iTax's assessees and its link rows (misc_items: AMLNK links
-- an assessee to an Audit-Manager company; BSLNK/PLLNK link vertical-form lines to iTax items).
CREATE TABLE assessee (company REAL, comp_name TEXT COLLATE NOCASE);
CREATE TABLE misc_items (type TEXT COLLATE NOCASE, name1 TEXT COLLATE NOCASE,
  name2 TEXT COLLATE NOCASE, Am3 REAL, Am4 REAL, amt1 REAL);
