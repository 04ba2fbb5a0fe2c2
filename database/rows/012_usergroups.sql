-- The installation's database administrator is a CRM administrator.
insert into sys.sysgroups (group_name, member_name) values ('crm_administrator', 'dba') on conflict do nothing;
