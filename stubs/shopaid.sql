-- Stand-in for the retail host's database: the tables and the procedure that the SMS plug-in uses.
DROP DATABASE IF EXISTS shopaid;
CREATE DATABASE shopaid;
USE shopaid;

CREATE TABLE WebSettings (StoreCode INT, OptionName VARCHAR(50), OptionValue VARCHAR(200), PRIMARY KEY (StoreCode, OptionName));

CREATE TABLE Bills (StoreCode INT, TerminalNumber INT, BillDate DATE, BillSeries VARCHAR(10), BillNumber INT,
  BillAmount DECIMAL(12,2), CustomerName VARCHAR(100), CustomerMobile VARCHAR(20), UserName VARCHAR(50),
  PRIMARY KEY (StoreCode, TerminalNumber, BillDate, BillSeries, BillNumber));

CREATE TABLE AutoSMS (SMSID INT AUTO_INCREMENT PRIMARY KEY, SMSDate DATETIME, SentTo VARCHAR(100), SentToType INT,
  SentBy VARCHAR(100), EventType INT, SMSMessage TEXT, PhoneNumber VARCHAR(20), ResponseText TEXT);

CREATE FUNCTION XmlValue(s TEXT) RETURNS TEXT DETERMINISTIC
  RETURN REPLACE(REPLACE(REPLACE(s, '&', '&amp;'), '<', '&lt;'), '"', '&quot;');

DELIMITER //
CREATE PROCEDURE ssp_TSMS_GetCustomerDetails(StoreCode INT, TerminalNumber INT, BillDate DATE, BillSeries VARCHAR(10), BillNumber INT)
BEGIN
  SELECT (SELECT CONCAT('<BillInfo><BillDetails BDate="', b.BillDate, '" BillNumber="', b.BillNumber,
      '" BillAmount="', b.BillAmount, '" CAMobile="', XmlValue(b.CustomerMobile), '" CustomerName="', XmlValue(b.CustomerName),
      '" UserName="', XmlValue(b.UserName), '"/></BillInfo>')
    FROM Bills b WHERE b.StoreCode = StoreCode AND b.TerminalNumber = TerminalNumber AND b.BillDate = BillDate
      AND b.BillSeries = BillSeries AND b.BillNumber = BillNumber);
END//
DELIMITER ;

INSERT INTO WebSettings VALUES (1, 'SMSUserID', 'sylalia'), (1, 'SMSPassword', 'secret'), (1, 'SMSSender', 'SYLALI');
INSERT INTO Bills VALUES (1, 1, '2014-07-16', 'SD', 7, 2450.00, 'Asha Menon', '9840012345', 'ravi');
