-- The center database: the trades that stores upload, in the column order of Service1's INSERTs.
CREATE TABLE TradeLog (BusinessDate date, TradeNumber integer, TradeDateTime timestamp, SalesPrice integer, SalesQuantity integer,
  OutTaxPrice integer, InTaxPrice integer, SubPrice integer);
CREATE TABLE TradeLineItemLog (BusinessDate date, TradeNumber integer, LineItemNo integer, ItemCode varchar(13), MiddleGroupCode varchar(10),
  LargeGroupCode varchar(10), SalesPrice integer, Quantity integer, TaxArea varchar(1), TaxRate numeric(5,2), ItemName varchar(40),
  MiddleGroupName varchar(40), LargeGroupName varchar(40));
CREATE TABLE TradePaymentLog (BusinessDate date, TradeNumber integer, PaymentNo integer, PaymentArea varchar(2), PaymentName varchar(20),
  PaymentPrice integer);
