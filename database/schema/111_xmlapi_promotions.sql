-- Quote promotions (006 XmlApi Quote.CalculatePromotions through 026's n_intdata_quote.calculatepromotions, whose
-- lists d_list_quotehdr_promos, d_list_quotehdr_promosoverall and d_list_quotelne_promos read these columns).
-- A promotion with a product (prodref) is a line promotion on that product's lines; one without is an overall
-- promotion on the quote's value. discounttype: 0 and 3 add a zero-value line, 1 a value (discountvalue) or a
-- percentage of the spend (discpercentage), 2 makes the cheapest units free (cheapestfreeqty, line promotions).
-- customertype: blank for every customer, 1 for a contact whose division has a name, 2 for one without (the
-- third argument of the lists). A promotion applies from startdate to enddate (blank: no limit).
create table if not exists dba.promotion (
  promotionid varchar(30) primary key,
  opco_code varchar(30) not null,
  prodref varchar(40),
  customertype varchar(1),
  startdate date,
  enddate date,
  discounttype integer not null default 1,
  discountproditem varchar(40),
  discountvalue numeric(14,4),
  discpercentage numeric(9,4),
  maxperorder integer,
  minqty numeric(14,4),
  minvalue numeric(14,4),
  cheapestfreeqty integer,
  overwritedesc varchar(255),
  stopapplyingoverall varchar(1) default '0'
);
