-- The problem type / analysis matrix (026 n_intlist_probtypematrix, 006 XmlApi.ProbTypeMatrixList): five levels of
-- problem type and five of analysis, each a table of codes and descriptions, and the matrix of the combinations
-- that may be chosen. Names as the code reads them: getpamfieldname's <table>_<column>, getnextpamlevel's select,
-- buildpamfiltersql's probtypematrix.* and probtype.extranet. dba.probtype itself is in 029_ui.sql.
alter table dba.probtype add column if not exists extranet smallint not null default 0;
create table if not exists dba.probtype2 (probtypecd2 varchar(30) primary key, typedesc2 varchar(128));
create table if not exists dba.probtype3 (probtypecd3 varchar(30) primary key, typedesc3 varchar(128));
create table if not exists dba.probtype4 (probtypecd4 varchar(30) primary key, typedesc4 varchar(128));
create table if not exists dba.probtype5 (probtypecd5 varchar(30) primary key, typedesc5 varchar(128));
create table if not exists dba.probanal1 (analysiscd varchar(30) primary key, analysisdesc varchar(128));
create table if not exists dba.probanal2 (analysiscd2 varchar(30) primary key, analysisdesc2 varchar(128));
create table if not exists dba.probanal3 (analysiscd3 varchar(30) primary key, analysisdesc3 varchar(128));
create table if not exists dba.probanal4 (analysiscd4 varchar(30) primary key, analysisdesc4 varchar(128));
create table if not exists dba.probanal5 (analysiscd5 varchar(30) primary key, analysisdesc5 varchar(128));
create table if not exists dba.probtypematrix (
  probtypecd varchar(30),
  probtypecd2 varchar(30),
  probtypecd3 varchar(30),
  probtypecd4 varchar(30),
  probtypecd5 varchar(30),
  analysis1 varchar(30),
  analysis2 varchar(30),
  analysis3 varchar(30),
  analysis4 varchar(30),
  analysis5 varchar(30),
  obsolete smallint not null default 0
);
-- A relationship between two records (026 n_intdata_relationship, 006 XmlApi.Relationship): loaded by its type
-- (dba.relationshiptype's relationship_code), the record it is from and the record it is to.
create table if not exists dba.relationships (
  relationship_code varchar(30) not null,
  from_object_id integer not null,
  to_object_id integer not null,
  primary key (relationship_code, from_object_id, to_object_id)
);
