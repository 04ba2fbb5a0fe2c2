-- The screen customiser's required fields (006 XmlApi CustomiserAdmin through 026's n_internaladmin_customiser,
-- d_admin_required_fields): which column of which table must be filled in.
create table if not exists dba.system_requiredfields (
  tablename varchar(128) not null,
  columnname varchar(128) not null,
  primary key (tablename, columnname)
);
