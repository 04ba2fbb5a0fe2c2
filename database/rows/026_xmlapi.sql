-- The rows an installation needs for 026: the key increments of the tables 026 adds to.
insert into dba.system_increments values ('contact', '0') on conflict do nothing;
insert into dba.system_increments values ('addphone.addphoneid', '0') on conflict do nothing;
insert into dba.system_increments values ('spokehistory.spokehistoryid', '0') on conflict do nothing;
insert into dba.system_increments values ('notepad.noteid', '0') on conflict do nothing;
insert into dba.system_increments values ('company', '0') on conflict do nothing;
insert into dba.system_increments values ('address', '0') on conflict do nothing;
insert into dba.system_increments values ('division', '0') on conflict do nothing;
insert into dba.system_increments values ('lead', '0') on conflict do nothing;
insert into dba.system_increments values ('job.jobid', '0') on conflict do nothing;
insert into dba.system_increments values ('contract.contractid', '0') on conflict do nothing;
insert into dba.system_increments values ('problem', '0') on conflict do nothing;
insert into dba.system_increments values ('document', '0') on conflict do nothing;
insert into dba.system_increments values ('sledger.sledgerid', '0') on conflict do nothing;
insert into dba.system_increments values ('campaign.campaignid', '0') on conflict do nothing;
