-- iTaxAM.mdb (ini ITAX/ITAXAM folder): the iTax run's request to the link program, one row.
CREATE TABLE Main (Glyear TEXT COLLATE NOCASE, Glcode TEXT COLLATE NOCASE, Glrep TEXT COLLATE NOCASE,
  Glcompany TEXT COLLATE NOCASE, GlServer TEXT COLLATE NOCASE, GlClient TEXT COLLATE NOCASE,
  Glstatus TEXT COLLATE NOCASE, SpInc REAL);
