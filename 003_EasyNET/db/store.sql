-- The store database: masters read by the sales screen and the trade tables it writes.
-- Column order matters: the program reads Select * and inserts VALUES(...) by position.
CREATE TABLE StoreMaster (StoreCode varchar(10) NOT NULL);
CREATE TABLE LargeGroupMaster (LargeGroupCode varchar(10) PRIMARY KEY, Name varchar(40) NOT NULL);
CREATE TABLE MiddleGroupMaster (MiddleGroupCode varchar(10) PRIMARY KEY, LargeGroupCode varchar(10) NOT NULL, Name varchar(40) NOT NULL);
CREATE TABLE TaxRateMaster (TaxRateCode varchar(2) PRIMARY KEY, TaxArea varchar(1) NOT NULL, TaxRate numeric(5,2) NOT NULL);
CREATE TABLE ItemMaster (ItemCode varchar(13) PRIMARY KEY, MiddleGroupCode varchar(10) NOT NULL, TaxRateCode varchar(2) NOT NULL, UnitPrice integer NOT NULL, Name varchar(40) NOT NULL);
CREATE TABLE TradeLog (BusinessDate date, TradeNumber integer, TradeDateTime timestamp, SalesPrice integer, SalesQuantity integer,
  OutTaxPrice integer, InTaxPrice integer, SubPrice integer, PRIMARY KEY (BusinessDate, TradeNumber));
CREATE TABLE TradeLineItemLog (BusinessDate date, TradeNumber integer, LineItemNo integer, ItemCode varchar(13), MiddleGroupCode varchar(10),
  LargeGroupCode varchar(10), SalesPrice integer, Quantity integer, TaxArea varchar(1), TaxRate numeric(5,2), ItemName varchar(40),
  MiddleGroupName varchar(40), LargeGroupName varchar(40), PRIMARY KEY (BusinessDate, TradeNumber, LineItemNo));
CREATE TABLE TradePaymentLog (BusinessDate date, TradeNumber integer, PaymentNo integer, PaymentArea varchar(2), PaymentName varchar(20),
  PaymentPrice integer, PRIMARY KEY (BusinessDate, TradeNumber, PaymentNo));

INSERT INTO StoreMaster VALUES ('0001001');
INSERT INTO TaxRateMaster VALUES ('01', '1', 10), ('02', '2', 10), ('03', '1', 8), ('04', '2', 8);
INSERT INTO LargeGroupMaster VALUES ('10', '食品'), ('20', '飲料'), ('30', '日用品');
INSERT INTO MiddleGroupMaster VALUES ('1010', '10', '菓子'), ('1020', '10', 'パン'), ('2010', '20', 'お茶'), ('2020', '20', 'コーヒー'),
  ('3010', '30', '文房具');
INSERT INTO ItemMaster VALUES
  ('1010001', '1010', '03', 120, 'チョコレート'), ('1010002', '1010', '03', 150, 'ポテトチップス'), ('1010003', '1010', '04', 108, 'ガム'),
  ('1010004', '1010', '03', 200, 'クッキー'), ('1010005', '1010', '04', 324, 'せんべい'), ('1010006', '1010', '03', 98, 'キャンディ'),
  ('1010007', '1010', '03', 250, 'ビスケット'), ('1010008', '1010', '04', 540, 'ようかん'), ('1010009', '1010', '03', 180, 'グミ'),
  ('1010010', '1010', '03', 130, 'ラムネ'), ('1010011', '1010', '04', 216, 'まんじゅう'),
  ('1020001', '1020', '03', 160, '食パン'), ('1020002', '1020', '04', 270, 'メロンパン'),
  ('2010001', '2010', '04', 162, '緑茶'), ('2010002', '2010', '03', 140, '麦茶'),
  ('2020001', '2020', '03', 150, '缶コーヒー'),
  ('3010001', '3010', '01', 100, 'ボールペン'), ('3010002', '3010', '02', 330, 'ノート');
