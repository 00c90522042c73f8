-- Security administration: tables and the procedures that the SAM classes name, as PostgreSQL
-- functions.

CREATE TABLE sam_tmenumst (
    menuid     text PRIMARY KEY,
    menuname   text,
    parentid   text,
    scrid      text,
    ishistreqd text NOT NULL DEFAULT '0'
);
