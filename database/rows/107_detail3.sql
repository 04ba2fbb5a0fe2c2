-- Rows to try the detail screens' Change Parent and a division's save by hand (ids 9300-9399): two companies, a
-- division with its address under each, a contact in the first division.
insert into dba.company (compno, compname) values (9300, 'D93 Ashby Stairs Ltd'), (9301, 'D93 Brook Timber Ltd') on conflict do nothing;
insert into dba.address (addrno, compno, address1, address3, postcode) values (9300, 9300, '4 Canal Wharf', 'Leeds', 'LS1 4BR'), (9301, 9301, '9 Minster Yard', 'York', 'YO1 7HH') on conflict do nothing;
insert into dba.division (divno, compno, divname, opcompany, addrno) values (9300, 9300, 'D93 Ashby Leeds', 'UK', 9300), (9301, 9301, 'D93 Brook York', 'UK', 9301) on conflict do nothing;
insert into dba.contact (contno, divno, forename, surname) values (9300, 9300, 'Alan', 'D93Ashby') on conflict do nothing;
