insert into ShopType (ShopTypeID) values (1);
insert into ShopType (ShopTypeID) values (2);
insert into productlevel (ProductlevelID, ProductlevelCode, ProductlevelName, ShopTypeID, Deleted, IsEvent, EndShopDate)
    values (1, 'S01', 'Siam', 1, 0, 0, null);
insert into productlevel (ProductlevelID, ProductlevelCode, ProductlevelName, ShopTypeID, Deleted, IsEvent, EndShopDate)
    values (2, 'S02', 'Chiang Mai', 1, 0, 0, null);
insert into productlevel (ProductlevelID, ProductlevelCode, ProductlevelName, ShopTypeID, Deleted, IsEvent, EndShopDate)
    values (3, 'E01', 'Book Fair 2020', 2, 0, 1, '2020-04-30');
insert into productlevel (ProductlevelID, ProductlevelCode, ProductlevelName, ShopTypeID, Deleted, IsEvent, EndShopDate)
    values (4, 'E02', 'Food Expo', 2, 0, 1, '2099-12-31');
insert into Staffs (StaffID, StaffCode, StaffFirstName, StaffLastName) values (1, 'ST01', 'Somchai', 'Jaidee');
insert into Staffs (StaffID, StaffCode, StaffFirstName, StaffLastName) values (2, 'ST02', 'Malee', 'Sukjai');
