-- Tables that the framework stand-ins in stubs/ keep: pending (unauthorised) records, drafts and
-- sequence numbers.
CREATE TABLE IF NOT EXISTS frw_tunauth (
    menuid  text NOT NULL,
    mainval text NOT NULL,
    brid    text NOT NULL,
    scrxml  text,
    crtdby  text,
    crtddt  text,
    PRIMARY KEY (menuid, mainval, brid)
);

CREATE TABLE IF NOT EXISTS frw_tdraft (
    pkid    serial PRIMARY KEY,
    menuid  text,
    mainval text,
    brid    text,
    scrxml  text,
    crtdby  text,
    crtddt  text
);

CREATE TABLE IF NOT EXISTS frw_tseqno (
    purpose   text NOT NULL,
    brid      text NOT NULL,
    lastvalue bigint NOT NULL,
    PRIMARY KEY (purpose, brid)
);
