-- A record's links (006 PsSystem.GetOpenRecordLink; 028's Outlook appointment/task template and the backstage's
-- "get a link"), in the forms 028's title bar builds: the desktop link is the mibelor:// link 014's handler hands to
-- the running CRM; the web link is the web CRM's view of the record on the installation's domain (option
-- EnvironmentDomain, else the default domain, as 006's InstallationShared.Get365Domain).
create or replace function dba.detail_getdesktoplink(objecttype varchar, objectid varchar) returns varchar language sql stable as $$
  select ('mibelor://openwindow/?objecttype=' || $1 || '&objectid=' || $2)::varchar
$$;
create or replace function dba.detail_getweblink(objecttype varchar, objectid varchar) returns varchar language sql stable as $$
  select ('https://crm.' || coalesce(nullif((select o."value" from dba.options o where o."option" = 'EnvironmentDomain'), ''), 'cloudcrm.example')
          || '/view/' || $1 || '/' || $2)::varchar
$$;
