-- The rows an installation needs for 006.
insert into dba.homecurrency (opco_code, opco_desc) values ('UK', 'WeldaVan UK');
insert into dba.system_cache (sectionname, itemid, md5hash) values ('system_cache', 'summary', md5('initial'));
insert into dba.options ("option", "value") values ('XMLAPIVersion', '702000000');
insert into dba.system_increments (incrementname, lastvalue) values ('system_messagequeue.itemid', 0);
insert into dba."user" (usercode, username, emailaddr, dictionary) values ('dba', 'Database administrator', '', 'default') on conflict do nothing;
