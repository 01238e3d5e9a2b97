create table shop_data (
  shopid int not null primary key,
  shopname varchar(100) not null
);

create table staffroleaccessshop (
  staffroleid int not null,
  shopid int not null,
  primary key (staffroleid, shopid)
);

create table vendorgroup (
  vendorgroupid int not null primary key,
  vendorgroupname varchar(100) not null,
  shopid int not null
);

create table vendors (
  vendorid int not null primary key,
  vendorgroupid int not null,
  vendorcode varchar(50) not null,
  vendorname varchar(200) not null
);
