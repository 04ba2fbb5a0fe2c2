-- 024's system option an installation has: 1 or 2 makes Access Dimensions' stock sub-analyses the company's warehouses
-- (the Warehouses and Stock Levels items read d_accimp_dimensions_warehouse_source / _stockbywarehouse_source); any
-- other value keeps the one consolidated warehouse (the _basic_ sources).
insert into dba.options ("option", "value") select 'use sub-analysis as warehouse in access', '0'
  where not exists (select 1 from dba.options where "option" = 'use sub-analysis as warehouse in access');
