-- 025 JaldaVex (profiling): the profiles the profile manager creates and renames.
create table if not exists dba.profilingprofile (
  proid integer primary key,
  name varchar(128)
);
insert into dba.system_increments (incrementname, lastvalue)
  select 'profilingprofile.proid', 0
  where not exists (select 1 from dba.system_increments where lower(incrementname) = 'profilingprofile.proid');

-- The categories (a tree: parentid is the category above, NULL at the top; sequence orders siblings),
-- the record levels (objecttype) each category applies to, the records that are members of a
-- category, and a profile's criteria (member 1: member of the category, 0: not a member of it).
-- The category manager deletes a category's own rows; its sub categories (when the user chooses to delete
-- them as well) and their levels, memberships and criteria go with it (on delete cascade).
create table if not exists dba.profilingcategory (
  catid integer primary key,
  parentid integer references dba.profilingcategory (catid) on delete cascade,
  name varchar(128),
  sequence integer
);
create table if not exists dba.profilingcategoryobjecttype (
  catid integer not null references dba.profilingcategory (catid) on delete cascade,
  objecttype varchar(30) not null,
  primary key (catid, objecttype)
);
create table if not exists dba.profilingcategorymembership (
  catid integer not null references dba.profilingcategory (catid) on delete cascade,
  objecttype varchar(30) not null,
  objectid varchar(30) not null,
  primary key (catid, objecttype, objectid)
);
create table if not exists dba.profilingprofilecriteria (
  catid integer not null references dba.profilingcategory (catid) on delete cascade,
  proid integer not null,
  member smallint not null default 1,
  primary key (catid, proid)
);
insert into dba.system_increments (incrementname, lastvalue)
  select 'profilingcategory.catid', 0
  where not exists (select 1 from dba.system_increments where lower(incrementname) = 'profilingcategory.catid');
