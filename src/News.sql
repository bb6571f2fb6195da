create table ShopType (ShopTypeID int primary key);
create table productlevel (ProductlevelID int primary key, ProductlevelCode varchar(20), ProductlevelName varchar(100),
    ShopTypeID int, Deleted int, IsEvent int, EndShopDate datetime);
create table Staffs (StaffID int primary key, StaffCode varchar(20), StaffFirstName varchar(50), StaffLastName varchar(50));
create table feedsection (SectionID int primary key, SectionTitle varchar(200), SectionDescription varchar(1000), Published int, Deleted int);
create table feedcategory (CategoryID int primary key, CategoryTitle varchar(200), CategoryDescription varchar(1000), Published int,
    SectionID int, Deleted int);
create table feedcontent (ContentID int primary key, Title varchar(200), Description varchar(1000), Detail varchar(8000), Published int,
    Created datetime, Modified datetime, Deleted int, SectionID int, CategoryID int, InsertStaffID int,
    StartPublished datetime, FinishPublished datetime, UpdateStaffID int, FileType int);
create table feedlink (ContentID int, ShopID int, primary key (ContentID, ShopID));
create table FeedProperty (ID int primary key, FeedFolder varchar(500));
