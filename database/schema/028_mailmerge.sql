-- Mail merges and their stored documents (006 XmlApi.MailMergeBlob: 028 BlobHelper Get/SetMailmergeBlob).
create table if not exists dba.mailmerge (
  mailmergeid integer not null primary key,
  description varchar(100)
);
create table if not exists dba.mailmergeblob (
  mailmergeid integer not null primary key references dba.mailmerge (mailmergeid),
  documentblob bytea
);
