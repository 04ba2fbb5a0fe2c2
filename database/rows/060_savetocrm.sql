-- 010 SaveToCRM: the largest document (KB) a saved e-mail may be (DocumentBlob.ImportFromFile refuses files when unset).
insert into dba.options ("option", "value") values ('maximum document size', '10240') on conflict do nothing;
