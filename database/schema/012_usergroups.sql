-- Group membership of database users (the database's own SYS.SYSGROUPS): a user's CRM roles are the
-- groups it is a member of (d_system_user_roles; 006's User.HasRole, 012's CacheManager.GetUserRoles).
create table if not exists sys.sysgroups (
  group_name varchar(128) not null,
  member_name varchar(128) not null,
  primary key (group_name, member_name)
);
