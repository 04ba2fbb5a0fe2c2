-- Access Dimensions special pricing (024's ten special pricing items, offered when the CRM has
-- dba.dimensions_stk_price_matrix_adv and dba.dimensions_stk_matrix): each Access table and the CRM's copy of it per
-- operating company, keyed by code and line (a record's lines; 0 for a one-line record).
create table if not exists dbo.stk_price_list_cust (code varchar(30) not null, line integer not null default 0, description varchar(60), value numeric(14,4), primary key (code, line));
create table if not exists dba.dimensions_stk_price_list_cust (opco varchar(30) not null, customsort varchar(42) not null, code varchar(30), line integer, description varchar(60), value numeric(14,4), primary key (opco, customsort));
create table if not exists dbo.stk_price_list_settings (code varchar(30) not null, line integer not null default 0, description varchar(60), value numeric(14,4), primary key (code, line));
create table if not exists dba.dimensions_stk_price_list_settings (opco varchar(30) not null, customsort varchar(42) not null, code varchar(30), line integer, description varchar(60), value numeric(14,4), primary key (opco, customsort));
create table if not exists dbo.stk_price_lists (code varchar(30) not null, line integer not null default 0, description varchar(60), value numeric(14,4), primary key (code, line));
create table if not exists dba.dimensions_stk_price_lists (opco varchar(30) not null, customsort varchar(42) not null, code varchar(30), line integer, description varchar(60), value numeric(14,4), primary key (opco, customsort));
create table if not exists dbo.stk_price_matrix_adv (code varchar(30) not null, line integer not null default 0, description varchar(60), value numeric(14,4), primary key (code, line));
create table if not exists dba.dimensions_stk_price_matrix_adv (opco varchar(30) not null, customsort varchar(42) not null, code varchar(30), line integer, description varchar(60), value numeric(14,4), primary key (opco, customsort));
create table if not exists dbo.stk_price_matrix_det (code varchar(30) not null, line integer not null default 0, description varchar(60), value numeric(14,4), primary key (code, line));
create table if not exists dba.dimensions_stk_price_matrix_det (opco varchar(30) not null, customsort varchar(42) not null, code varchar(30), line integer, description varchar(60), value numeric(14,4), primary key (opco, customsort));
create table if not exists dbo.stk_price_matrix_subana (code varchar(30) not null, line integer not null default 0, description varchar(60), value numeric(14,4), primary key (code, line));
create table if not exists dba.dimensions_stk_price_matrix_subana (opco varchar(30) not null, customsort varchar(42) not null, code varchar(30), line integer, description varchar(60), value numeric(14,4), primary key (opco, customsort));
create table if not exists dbo.stk_price_matrix_wod (code varchar(30) not null, line integer not null default 0, description varchar(60), value numeric(14,4), primary key (code, line));
create table if not exists dba.dimensions_stk_price_matrix_wod (opco varchar(30) not null, customsort varchar(42) not null, code varchar(30), line integer, description varchar(60), value numeric(14,4), primary key (opco, customsort));
create table if not exists dbo.stk_price_matrix_wod_det (code varchar(30) not null, line integer not null default 0, description varchar(60), value numeric(14,4), primary key (code, line));
create table if not exists dba.dimensions_stk_price_matrix_wod_det (opco varchar(30) not null, customsort varchar(42) not null, code varchar(30), line integer, description varchar(60), value numeric(14,4), primary key (opco, customsort));
create table if not exists dbo.stk_matrix (code varchar(30) not null, line integer not null default 0, description varchar(60), value numeric(14,4), primary key (code, line));
create table if not exists dba.dimensions_stk_matrix (opco varchar(30) not null, customsort varchar(42) not null, code varchar(30), line integer, description varchar(60), value numeric(14,4), primary key (opco, customsort));
create table if not exists dbo.stk_stock_2 (code varchar(30) not null, line integer not null default 0, description varchar(60), value numeric(14,4), primary key (code, line));
create table if not exists dba.dimensions_stk_stock_2 (opco varchar(30) not null, customsort varchar(42) not null, code varchar(30), line integer, description varchar(60), value numeric(14,4), primary key (opco, customsort));
