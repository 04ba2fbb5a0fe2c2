-- 010 SaveToCRM: what saving an e-mail as a document writes (XmlApi.Document through d_detail_document, and 006's
-- n_internal_documentblob, which keeps the mail file in dba.documentblob and sets storagetype/fileext).
alter table dba.document add column if not exists doctypecd varchar(30);
alter table dba.document add column if not exists storagetype integer;
alter table dba.document add column if not exists fileext varchar(10);
alter table dba.document add column if not exists originalfilefullpath varchar(255);
alter table dba.document add column if not exists searchtext text;
alter table dba.document add column if not exists emailsubject varchar(255);
alter table dba.document add column if not exists toaddress text;
alter table dba.document add column if not exists fromaddress varchar(255);
alter table dba.document add column if not exists ccaddress text;
alter table dba.document add column if not exists bccaddress text;
alter table dba.document add column if not exists attachments text;
alter table dba.document add column if not exists direction integer;
alter table dba.document add column if not exists bodylength integer;
alter table dba.document add column if not exists previewhash varchar(32);
alter table dba.document add column if not exists documentdate timestamp;
create table if not exists dba.documentblob (
  documentno integer not null,
  documentblob bytea,
  primary key (documentno)
);
