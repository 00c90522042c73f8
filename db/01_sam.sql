-- Security administration: tables and the procedures that the SAM classes name, as PostgreSQL
-- functions.

CREATE TABLE sam_tmenumst (
    menuid     text PRIMARY KEY,
    menuname   text,
    parentid   text,
    scrid      text,
    ishistreqd text NOT NULL DEFAULT '0'
);

-- The menu tree, every menu.
CREATE FUNCTION sam_sselectmenu() RETURNS TABLE (menuid text, menuname text, parentid text, scrid text)
LANGUAGE sql AS $$
    SELECT m.menuid, m.menuname, m.parentid, m.scrid FROM sam_tmenumst m ORDER BY m.menuid;
$$;

-- Groups and user groups.
CREATE TABLE sam_tgrpmst (
    grpid   text PRIMARY KEY,
    grpname text
);
CREATE FUNCTION sam_scomgroups() RETURNS TABLE (grpid text, grpname text)
LANGUAGE sql AS $$
    SELECT g.grpid, g.grpname FROM sam_tgrpmst g ORDER BY g.grpid;
$$;

CREATE TABLE sam_tusrgrpmst (
    usrgrpid   text PRIMARY KEY,
    usrgrpname text
);
CREATE FUNCTION sam_susergroups() RETURNS TABLE (usrgrpid text, usrgrpname text)
LANGUAGE sql AS $$
    SELECT g.usrgrpid, g.usrgrpname FROM sam_tusrgrpmst g ORDER BY g.usrgrpid;
$$;

-- Branch master and its history.
CREATE TABLE sam_tbrmst (
    brid   text PRIMARY KEY,
    brname text
);
CREATE TABLE sam_tbrmsthist (LIKE sam_tbrmst, hisdt timestamp NOT NULL DEFAULT now());

-- The branch with this id.
CREATE FUNCTION sam_scomvalidbranch(p_brid text) RETURNS TABLE (brid text, brname text)
LANGUAGE sql AS $$
    SELECT b.brid, b.brname FROM sam_tbrmst b WHERE b.brid = p_brid;
$$;

-- The branch's history records, newest first.
CREATE FUNCTION cus_sgethistbrandetldisp(p_brid text) RETURNS TABLE (brid text, brname text, hisdt timestamp)
LANGUAGE sql AS $$
    SELECT h.brid, h.brname, h.hisdt FROM sam_tbrmsthist h WHERE h.brid = p_brid ORDER BY h.hisdt DESC;
$$;

-- Roles, each of a branch.
CREATE TABLE sam_trolemst (
    roleid   text PRIMARY KEY,
    rolename text,
    brid     text
);

-- The roles of a branch.
CREATE FUNCTION sam_svalidrole(p_brid text) RETURNS TABLE (roleid text, rolename text, brid text)
LANGUAGE sql AS $$
    SELECT r.roleid, r.rolename, r.brid FROM sam_trolemst r WHERE r.brid = p_brid ORDER BY r.roleid;
$$;

-- The role with this id.
CREATE FUNCTION sam_sselectrole(p_roleid text) RETURNS TABLE (roleid text, rolename text, brid text)
LANGUAGE sql AS $$
    SELECT r.roleid, r.rolename, r.brid FROM sam_trolemst r WHERE r.roleid = p_roleid;
$$;

-- Users.
CREATE TABLE sam_tusrmst (
    usrid   text PRIMARY KEY,
    usrname text,
    brid    text,
    roleid  text
);
CREATE FUNCTION sam_svalidusrid(p_usrid text) RETURNS TABLE (usrid text, usrname text, brid text, roleid text)
LANGUAGE sql AS $$
    SELECT u.usrid, u.usrname, u.brid, u.roleid FROM sam_tusrmst u WHERE u.usrid = p_usrid;
$$;

-- Screens.
CREATE TABLE sam_tscrmst (
    scrid   text PRIMARY KEY,
    scrname text
);
CREATE FUNCTION sam_svalidscrid(p_scrid text) RETURNS TABLE (scrid text, scrname text)
LANGUAGE sql AS $$
    SELECT s.scrid, s.scrname FROM sam_tscrmst s WHERE s.scrid = p_scrid;
$$;

-- Business operations; the delete gives how many rows went.
CREATE TABLE sam_tbusoprmst (
    oprtnid   text PRIMARY KEY,
    oprtnname text
);
CREATE FUNCTION sam_dbusoprmaster(p_oprtnid text) RETURNS TABLE (rowcnt integer)
LANGUAGE sql AS $$
    WITH d AS (DELETE FROM sam_tbusoprmst WHERE oprtnid = p_oprtnid RETURNING 1)
    SELECT count(*)::integer FROM d;
$$;
