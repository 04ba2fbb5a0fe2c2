-- 015's available stock items (offered by the accounting plug-ins 002, 011, 018, 024): physical stock less the
-- stock on sales orders, per warehouse and per product.
alter table dba.stockbywarehouse add column if not exists availablestock numeric(14,4);
alter table dba.proditem add column if not exists availablestock numeric(14,4);
