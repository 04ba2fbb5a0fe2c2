-- The call history (028 CRM.ProcessAction "tapi:callhistory" opens d_list_telephony_history): each finished call of
-- 017's telephony plug-in (TelephonyHistory.Log), as its ActiveCall holds it, with the CRM user who had the line.
-- calltype is 017's Plugin.CallHistoryType: 1 incoming, 2 outgoing, 3 missed, 4 missed outgoing, 5 busy.
create table if not exists dba.telephony_history (
  callid serial primary key,
  calltype smallint not null,
  telephonenumber varchar(60),
  starttime timestamp,
  endtime timestamp,
  userid varchar(30)
);

-- The custom EBFs (hot fixes made for this installation) applied to the database: 028's loaded plug-ins and EBFs
-- dialog lists them under its plug-ins (d_checkcustomebfs). An EBF's script adds its row.
create table if not exists dba.system_customebf (
  ebfname varchar(128) primary key,
  ebfversion varchar(50),
  applied timestamp default current_timestamp,
  ebfdesc varchar(1000)
);
