-- The system options per operating company are cached by the CRM (006 PsSystem, sections datavalues\options and
-- datavalues\options_homecurrency): a change gives their cache section a new hash (dba.system_cache_changed, 029_ui.sql).
drop trigger if exists options_cache on dba.options;
create trigger options_cache after insert or update or delete on dba.options
  for each statement execute function dba.system_cache_changed('options');
drop trigger if exists options_homecurrency_cache on dba.options_homecurrency;
create trigger options_homecurrency_cache after insert or update or delete on dba.options_homecurrency
  for each statement execute function dba.system_cache_changed('options_homecurrency');
