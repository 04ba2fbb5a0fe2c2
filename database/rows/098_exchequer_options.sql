-- 011's system options an installation has: which account user field (1 to 4) holds the website the missing-divisions
-- import gives a new division (0: none).
insert into dba.options ("option", "value") select 'missing divisions exch website userfieldno', '0'
  where not exists (select 1 from dba.options where "option" = 'missing divisions exch website userfieldno');
