-- The system catalogue imports stamp on the rows they own (015 ImportItem.GetCatalogueCode).
insert into dba.prodcatalogue (cataloguecode, description, sequence) values ('SYSTEM', 'Accounts system', 1)
  on conflict (cataloguecode) do nothing;
-- The ODBC accounts system (020) as a named connection. An operating company imports from it once its modules are
-- mapped to it in dba.system_moduleconnections: proditem (020's MainAccountsAbra items), sledger (SalesAccountsAbra),
-- pledger (PurchaseAccountsAbra).
insert into dba.system_dbconnections (connection_name, parameters) values ('ODBCACCOUNTS', 'DSN=WeldaVanCRM;UID=dba;PWD=sql')
  on conflict (connection_name) do nothing;
