insert into shop_data values (1, 'Head office'), (2, 'Branch');
insert into staffroleaccessshop values (2, 1), (2, 2);
insert into vendorgroup values (1, 'Food', 1), (2, 'Drinks', 1), (3, 'Branch goods', 2), (4, 'Bulk', 1);
insert into vendors values
  (1, 1, 'V001', 'Fresh Farm'), (2, 1, 'V002', 'O''Brien Dairy'), (3, 2, 'D001', 'Cola Company'), (4, 3, 'B001', 'Branch Supplier');
set max_recursive_iterations = 2000;
insert into vendors
  with recursive n (i) as (select 1 union all select i + 1 from n where i < 1100)
  select 100 + i, 4, concat('M', lpad(i, 4, '0')), concat('Bulk vendor ', i) from n;
