-- 017 JaldaRel (telephony) checks its module licence with
-- SELECT dba.Modules.licensed FROM dba.Modules WHERE dba.Modules.module = 'telephony' AND dba.Modules.enabled = 1:
-- the licence table's licensed/enabled columns (the table still ships empty: nothing is licensed).
alter table dba.modules add column if not exists licensed smallint;
alter table dba.modules add column if not exists enabled smallint;
