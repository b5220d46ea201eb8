-- iTaxData.mdb (ini AM/AMPATH folder): Audit Manager's 3CD questions and their iTax numbers.
CREATE TABLE M_Q3CD (s_no REAL, iTaxNo REAL, Question TEXT COLLATE NOCASE);
