-- Maker-checker records: each entity's main table (Approve 'Y' once approved, 'N' while a change
-- waits), its history table, and the functions that the DAL classes' main-table halves call.

-- How many of the screen's menus keep history.
CREATE FUNCTION sam_sishistreqd(p_scrid text, p_menuid text) RETURNS TABLE (histcount integer)
LANGUAGE sql AS $$
    SELECT count(*)::integer FROM sam_tmenumst WHERE scrid = p_scrid AND menuid = p_menuid AND ishistreqd = '1';
$$;

-- Auto-post details
CREATE TABLE acc_tautopostdtls (
    autopostid text PRIMARY KEY,
    oprtnid    text,
    drglcode   text,
    crglcode   text,
    approve    text NOT NULL,
    crtdby     text,
    crtddt     text,
    authby     text,
    authdt     text
);
CREATE TABLE acc_tautopostdtlshist (LIKE acc_tautopostdtls, hisdt timestamp NOT NULL DEFAULT now());

CREATE FUNCTION acc_uautopostflag(p_id text, p_oprtnid text, p_dr text, p_cr text, p_by text, p_dt text, p_his integer)
RETURNS TABLE (rowcnt integer) LANGUAGE plpgsql AS $$
BEGIN
    IF p_his > 0 THEN
        INSERT INTO acc_tautopostdtlshist SELECT * FROM acc_tautopostdtls WHERE autopostid = p_id;
    END IF;
    UPDATE acc_tautopostdtls SET approve = 'N' WHERE autopostid = p_id;
    IF NOT FOUND THEN
        INSERT INTO acc_tautopostdtls (autopostid, oprtnid, drglcode, crglcode, approve, crtdby, crtddt)
        VALUES (p_id, p_oprtnid, p_dr, p_cr, 'N', p_by, p_dt);
    END IF;
    RETURN QUERY SELECT 1;
END $$;

CREATE FUNCTION acc_uautopostapprv(p_id text, p_oprtnid text, p_dr text, p_cr text, p_by text, p_dt text)
RETURNS TABLE (result text) LANGUAGE sql AS $$
    INSERT INTO acc_tautopostdtls AS t (autopostid, oprtnid, drglcode, crglcode, approve, authby, authdt)
    VALUES (p_id, p_oprtnid, p_dr, p_cr, 'Y', p_by, p_dt)
    ON CONFLICT (autopostid) DO UPDATE SET oprtnid = EXCLUDED.oprtnid, drglcode = EXCLUDED.drglcode,
        crglcode = EXCLUDED.crglcode, approve = 'Y', authby = p_by, authdt = p_dt
    RETURNING '-1';
$$;

CREATE FUNCTION acc_uautopostrej(p_id text) RETURNS TABLE (result text) LANGUAGE plpgsql AS $$
BEGIN
    DELETE FROM acc_tautopostdtls WHERE autopostid = p_id AND authby IS NULL;
    IF NOT FOUND THEN
        UPDATE acc_tautopostdtls SET approve = 'Y' WHERE autopostid = p_id;
    END IF;
    RETURN QUERY SELECT CASE WHEN FOUND THEN '-1' ELSE '0' END;
END $$;

CREATE FUNCTION acc_sautopostview(p_id text)
RETURNS TABLE (autopostid text, oprtnid text, drglcode text, crglcode text, approve text) LANGUAGE sql AS $$
    SELECT autopostid, oprtnid, drglcode, crglcode, approve FROM acc_tautopostdtls WHERE autopostid = p_id;
$$;

-- GL auto-post details
CREATE TABLE acc_tglautopostdtls (
    glautopostid text PRIMARY KEY,
    glcode       text,
    drcr         text,
    narration    text,
    approve      text NOT NULL,
    crtdby       text,
    crtddt       text,
    authby       text,
    authdt       text
);
CREATE TABLE acc_tglautopostdtlshist (LIKE acc_tglautopostdtls, hisdt timestamp NOT NULL DEFAULT now());

CREATE FUNCTION acc_uglautopostflag(p_id text, p_glcode text, p_drcr text, p_narration text, p_by text, p_dt text, p_his integer)
RETURNS TABLE (rowcnt integer) LANGUAGE plpgsql AS $$
BEGIN
    IF p_his > 0 THEN
        INSERT INTO acc_tglautopostdtlshist SELECT * FROM acc_tglautopostdtls WHERE glautopostid = p_id;
    END IF;
    UPDATE acc_tglautopostdtls SET approve = 'N' WHERE glautopostid = p_id;
    IF NOT FOUND THEN
        INSERT INTO acc_tglautopostdtls (glautopostid, glcode, drcr, narration, approve, crtdby, crtddt)
        VALUES (p_id, p_glcode, p_drcr, p_narration, 'N', p_by, p_dt);
    END IF;
    RETURN QUERY SELECT 1;
END $$;

CREATE FUNCTION acc_uglautopostapprv(p_id text, p_glcode text, p_drcr text, p_narration text, p_by text, p_dt text)
RETURNS TABLE (result text) LANGUAGE sql AS $$
    INSERT INTO acc_tglautopostdtls AS t (glautopostid, glcode, drcr, narration, approve, authby, authdt)
    VALUES (p_id, p_glcode, p_drcr, p_narration, 'Y', p_by, p_dt)
    ON CONFLICT (glautopostid) DO UPDATE SET glcode = EXCLUDED.glcode, drcr = EXCLUDED.drcr,
        narration = EXCLUDED.narration, approve = 'Y', authby = p_by, authdt = p_dt
    RETURNING '-1';
$$;

CREATE FUNCTION acc_uglautopostrej(p_id text) RETURNS TABLE (result text) LANGUAGE plpgsql AS $$
BEGIN
    DELETE FROM acc_tglautopostdtls WHERE glautopostid = p_id AND authby IS NULL;
    IF NOT FOUND THEN
        UPDATE acc_tglautopostdtls SET approve = 'Y' WHERE glautopostid = p_id;
    END IF;
    RETURN QUERY SELECT CASE WHEN FOUND THEN '-1' ELSE '0' END;
END $$;

CREATE FUNCTION acc_sglautopostview(p_id text)
RETURNS TABLE (glautopostid text, glcode text, drcr text, narration text, approve text) LANGUAGE sql AS $$
    SELECT glautopostid, glcode, drcr, narration, approve FROM acc_tglautopostdtls WHERE glautopostid = p_id;
$$;

-- Payout types
CREATE TABLE lon_tpayouttype (
    payouttypeid   text PRIMARY KEY,
    payouttypedesc text,
    payoutmode     text,
    approve        text NOT NULL,
    crtdby         text,
    crtddt         text,
    authby         text,
    authdt         text
);
CREATE TABLE lon_tpayouttypehist (LIKE lon_tpayouttype, hisdt timestamp NOT NULL DEFAULT now());

CREATE FUNCTION lon_upayouttypeflag(p_id text, p_desc text, p_mode text, p_by text, p_dt text, p_his integer)
RETURNS TABLE (rowcnt integer) LANGUAGE plpgsql AS $$
BEGIN
    IF p_his > 0 THEN
        INSERT INTO lon_tpayouttypehist SELECT * FROM lon_tpayouttype WHERE payouttypeid = p_id;
    END IF;
    UPDATE lon_tpayouttype SET approve = 'N' WHERE payouttypeid = p_id;
    IF NOT FOUND THEN
        INSERT INTO lon_tpayouttype (payouttypeid, payouttypedesc, payoutmode, approve, crtdby, crtddt)
        VALUES (p_id, p_desc, p_mode, 'N', p_by, p_dt);
    END IF;
    RETURN QUERY SELECT 1;
END $$;

CREATE FUNCTION lon_upayouttypeapprv(p_id text, p_desc text, p_mode text, p_by text, p_dt text)
RETURNS TABLE (result text) LANGUAGE sql AS $$
    INSERT INTO lon_tpayouttype AS t (payouttypeid, payouttypedesc, payoutmode, approve, authby, authdt)
    VALUES (p_id, p_desc, p_mode, 'Y', p_by, p_dt)
    ON CONFLICT (payouttypeid) DO UPDATE SET payouttypedesc = EXCLUDED.payouttypedesc,
        payoutmode = EXCLUDED.payoutmode, approve = 'Y', authby = p_by, authdt = p_dt
    RETURNING '-1';
$$;

CREATE FUNCTION lon_upayouttyperej(p_id text) RETURNS TABLE (result text) LANGUAGE plpgsql AS $$
BEGIN
    DELETE FROM lon_tpayouttype WHERE payouttypeid = p_id AND authby IS NULL;
    IF NOT FOUND THEN
        UPDATE lon_tpayouttype SET approve = 'Y' WHERE payouttypeid = p_id;
    END IF;
    RETURN QUERY SELECT CASE WHEN FOUND THEN '-1' ELSE '0' END;
END $$;

CREATE FUNCTION lon_spayouttypeview(p_id text)
RETURNS TABLE (payouttypeid text, payouttypedesc text, payoutmode text, approve text) LANGUAGE sql AS $$
    SELECT payouttypeid, payouttypedesc, payoutmode, approve FROM lon_tpayouttype WHERE payouttypeid = p_id;
$$;
