-- 018 Opera registered: its integration and schedule extensions (006's loader takes WeldaVan.Integration.Opera.dll
-- from the extensions folder) and the data system operaii (the code 018's order confirmation looks its connection up
-- by) that names the integration extension. An Opera company is a connection of that data system whose parameters
-- hold sourcedb=<data path>; (here the ODBC data source of Opera's data, e.g. sourcedb=WeldaVanCRM;), mapped to the
-- operating company's modules in dba.system_moduleconnections.
insert into dba.system_extensions (extensionid, applicationname, initialisationobject, description, obsolete)
  values ('WELDAVAN.INTEGRATION.OPERA.OPERAINTEGRATIONEXTENSION', 'Integration:IntegrationExtension',
          'WeldaVan.Integration.Opera.OperaIntegrationExtension', 'WeldaVan Opera Integration', 0),
         ('WELDAVAN.INTEGRATION.OPERA.OPERASCHEDULEEXTENSION', 'Integration:ScheduleExtension',
          'WeldaVan.Integration.Opera.OperaScheduleExtension', 'WeldaVan Opera Integration', 0)
  on conflict (extensionid) do nothing;
insert into dba.system_dbsystem (systemcode, description, extensionid)
  values ('operaii', 'Pegasus Opera', 'WeldaVan.Integration.Opera.OperaIntegrationExtension')
  on conflict (systemcode) do nothing;
-- The order confirmation item reads this option and needs a value: 0, the order numbers are Opera's own.
insert into dba.options ("option", "value") values ('Use internal numbering for online orders', '0') on conflict do nothing;
