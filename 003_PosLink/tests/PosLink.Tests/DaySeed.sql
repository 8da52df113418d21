-- What a till's owner programs for a day, as the program screens write it (numbers are the enum values
-- the screens store, named in the comments).
-- The terminal's one row, as its configuration screen saves it (edited when there, else added; its number left
-- as the tests' till has it): receipt printer 1, price level 1, sales keyboard 1.
UPDATE TerminalConfig SET EcrDescription = 'Till', ReceiptPrinter = 1, DefaultPriceLevel = 1, DefaultKeyboardLevel = 1,
  DefaultFunctionBarPage = 1, DefaultPaymentScreenPage = 1;
INSERT INTO TerminalConfig (EcrDescription, ReceiptPrinter, DefaultPriceLevel, DefaultKeyboardLevel, DefaultFunctionBarPage, DefaultPaymentScreenPage)
  SELECT 'Till', 1, 1, 1, 1, 1 WHERE NOT EXISTS (SELECT 1 FROM TerminalConfig);
-- Its business day, which the configuration screen writes with the row (today, where the row has none).
UPDATE TerminalConfig SET BusinessDay = date('now', 'localtime') WHERE BusinessDay IS NULL;
-- A manager level: every Flags1 right, Flags2 MenuSignonLoadsSalesScreen and StoreSendDoesNotLogoffClerk.
INSERT INTO ClerkSecurity (Description, SecurityLevel, KeyboardLevel, PriceLevel, Flags1, Flags2) VALUES ('Manager', 9, 1, 1, 8388607, 40960);
-- Clerk 1, whose sales open the drawer their payments open (ClerkDrawerFlags.Clerk 2).
INSERT INTO Clerks (ClerkID, Description, SecurityLevel, SignOnCode, CashDrawer) VALUES (1, 'Alice', 9, 1, 2);
INSERT INTO PriceLevels (PriceLevelNo, Description) VALUES (1, 'Standard');
INSERT INTO SalesGroups (SalesGroupNo, Description) VALUES (1, 'Cafe');
-- VAT 20 % included, shown on receipts (Flags1 ShowOnReceipt).
INSERT INTO TaxRates (TaxNo, Description, TaxRate, Flags1) VALUES (1, 'VAT', 20, 2);
INSERT INTO PLUS (PLUNo, Description, SalesGroupNo, TaxCode) VALUES (101, 'Coffee', 1, 1), (102, 'Tea', 1, 1), (103, 'Cake', 1, 1);
-- A price is a row per modifier (1 to 18) at a price level.
INSERT INTO PluPrices (PLUNo, Price, CondimentPrice, PriceLevel, ModifierNo) VALUES (101, 2.50, 0, 1, 1), (102, 1.80, 0, 1, 1), (103, 3.20, 0, 1, 1);
-- A latte, whose first condiment list is condiment keyboard 20 (milk), and oat milk; their prices at level 1 and at
-- happy hour, level 2.
INSERT INTO PLUS (PLUNo, Description, SalesGroupNo, TaxCode, TriggerList01) VALUES (104, 'Oat Milk', 1, 1, 0), (105, 'Latte', 1, 1, 20);
INSERT INTO PriceLevels (PriceLevelNo, Description) VALUES (2, 'Happy Hour');
INSERT INTO PluPrices (PLUNo, Price, CondimentPrice, PriceLevel, ModifierNo) VALUES (104, 0.60, 0.40, 1, 1), (105, 2.80, 0, 1, 1),
  (104, 0.50, 0.30, 2, 1), (105, 2.40, 0, 2, 1);
-- 10 % off the sale, given by its key only (DiscountUsing adjustment 0, RewardMethod ePercentageOff 0,
-- AutoApplyMethod Manual_ClickOnAdjKeyOnly 2).
INSERT INTO Adjustments (AdjustmentNo, Description, DiscountUsing, RewardMethod, RewardValue, AutoApplyMethod) VALUES (1, '10% Off', 0, 0, 10, 2);
-- Cash (eNumMediaTypes.Cash 14), opening drawer 1 (DrawerFlags.eDrawer1 2).
INSERT INTO Medias (MediaNo, Description, MediaType, OpensDrawerNo) VALUES (1, 'Cash', 14, 2);
-- Cash drawer 1 (eDeviceType.CashDrawer1 1) on serial port COM1 (eCommsMode.SERIAL 15, 9600 8N1), fired by
-- ESC p 0 25 250; no drawer is there.
INSERT INTO ExternalDevices (DeviceType, CommsMode, ComPort, BaudRate, DataBits, Parity, StopBits, DtrEnable, RTSEnable, CDPort, USBPort,
  IPAddress, IPPort, CardTagAsHex, OPOSPort, StringData1) VALUES (1, 15, 1, 9600, 8, 0, 1, 0, 0, 0, 0, '', 0, 0, '', '27/112/0/25/250');
-- FunctionType: eClerkLogon 1, eErrorCorrect 85, ePaymentScreen 163, ePrintReport 179, eOpenTable 147,
-- eStoreTableorTab 233, eManualPluEntry 124, eReceiptOnOff 189, eSplitBill 228 (its Split Type eSplitType.Advanced 1).
INSERT INTO Functions (FunctionNo, Description, FunctionType) VALUES (1, 'Clerk Logon', 1), (4, 'Error Correct', 85),
  (6, 'Print Report', 179), (7, 'Payment Screen', 163), (8, 'Open Table', 147), (9, 'Store', 233), (10, 'PLU Entry', 124),
  (11, 'Receipt On/Off', 189);
-- ePriceLevelChange 172 (DropDownValue1 the level, DropDownValue2 change method 1: this sale only), eRefund 193
-- (DropDownValue1 eRefundMethod.eBackToStock 1).
INSERT INTO Functions (FunctionNo, Description, FunctionType, DropDownValue1, DropDownValue2) VALUES (12, 'Happy Hour', 172, 2, 1), (13, 'Refund', 193, 1, 0);
INSERT INTO Functions (FunctionNo, Description, FunctionType, DropDownValue1, DropDownValue2) VALUES (228, 'Split Bill', 228, 0, 1);
-- The receipt printer (eNumCommsType.TCPIP 3, eNumPrinterModels.EpsonTMT88IV 31); its address is the test's.
INSERT INTO Printers (PrinterNo, Description, CommsType, ModelNo, IPAddress, TimeOut, AttachedToECR) VALUES (1, 'Receipt', 3, 31, '127.0.0.1', 5, 1);
-- Sales keyboard 1 (eKeyBoardType.MainKeyboard 0, eScreenMode.eNormal 1) with its PLU keys (enumKeyTypes.ePlu 1).
INSERT INTO KeyboardHead (KeyboardNo, KeyboardType, Description, ScreenMode, PriceLevel) VALUES (1, 0, 'Sales', 1, 1);
INSERT INTO KeyboardDet (KeyboardNo, PageNo, KeyCol, KeyRow, KeysRight, KeysDown, KeyType, KeyOffset, KeyText) VALUES
  (1, 1, 1, 1, 1, 1, 1, 101, 'Coffee'), (1, 1, 2, 1, 1, 1, 1, 102, 'Tea'), (1, 1, 3, 1, 1, 1, 1, 103, 'Cake'), (1, 1, 4, 1, 1, 1, 1, 105, 'Latte');
-- Condiment keyboard 20, a keyboard as the keyboard setup screen saves one (eKeyBoardType.MainKeyboard 0), at the sale's
-- price level (0), one milk at most.
INSERT INTO KeyboardHead (KeyboardNo, KeyboardType, Description, ScreenMode, PriceLevel, MinItems, MaxItems) VALUES (20, 0, 'Milk', 1, 0, 0, 1);
INSERT INTO KeyboardDet (KeyboardNo, PageNo, KeyCol, KeyRow, KeysRight, KeysDown, KeyType, KeyOffset, KeyText) VALUES (20, 1, 1, 1, 1, 1, 1, 104, 'Oat Milk');
-- The sales function bar (eFunctionBarTypes.SalesMode 14): functions (enumKeyTypes.eFunction 27), cash (eMedia 53)
-- and the discount (eAdjustments 63).
INSERT INTO FunctionBarDet (KeyboardNo, PageNo, KeyCol, KeyRow, KeysRight, KeysDown, KeyType, KeyOffset, KeyText) VALUES
  (14, 1, 1, 1, 1, 1, 27, 1, 'Clerk Logon'), (14, 1, 2, 1, 1, 1, 27, 4, 'Error Correct'), (14, 1, 1, 2, 1, 1, 27, 7, 'Payment Screen'),
  (14, 1, 2, 2, 1, 1, 53, 1, 'Cash'), (14, 1, 1, 3, 1, 1, 27, 8, 'Open Table'), (14, 1, 2, 3, 1, 1, 27, 9, 'Store'),
  (14, 1, 1, 4, 1, 1, 27, 10, 'PLU Entry'), (14, 1, 2, 4, 1, 1, 27, 11, 'Receipt On/Off'), (14, 1, 1, 5, 1, 1, 27, 12, 'Happy Hour'),
  (14, 1, 2, 5, 1, 1, 63, 1, '10% Off'), (14, 1, 1, 6, 1, 1, 27, 13, 'Refund'),
  (14, 1, 1, 7, 1, 1, 27, 228, 'Split Bill');
-- The X and Z reports of this terminal (eNumViewTypes.CURRENT_only 1; eNumReports Sales 33, Plu 32, Cash 3) and
-- their keys on reports keyboard 1 (enumKeyTypes.eBatchReports 54), with Print Report.
INSERT INTO BatchReportsHead (ReportNo, Description, LevelNo, ZClearLevel, ViewType) VALUES (1, 'X Report', 1, 0, 1), (2, 'Z Report', 1, 1, 1);
INSERT INTO BatchReportsDet (ReportNo, ReportSeq, ReportType, ReportOffset, ReportSubOffset, ReportSubOffset2) VALUES
  (1, 1, 33, -1, -1, -1), (1, 2, 32, -1, -1, -1), (1, 3, 3, -1, -1, -1), (2, 1, 33, -1, -1, -1), (2, 2, 32, -1, -1, -1), (2, 3, 3, -1, -1, -1);
INSERT INTO ReportsKeybDet (KeyboardNo, PageNo, KeyCol, KeyRow, KeysRight, KeysDown, KeyType, KeyOffset, KeyText) VALUES
  (1, 1, 1, 1, 1, 1, 54, 1, 'X Report'), (1, 1, 2, 1, 1, 1, 54, 2, 'Z Report'), (1, 1, 3, 1, 1, 1, 27, 6, 'Print Report');
-- Seating area 1, the bar, whose main keyboard is keyboard 2; its key Area Keyboard (eSeatingAreaDefaultKeyboard 208, numbered as its type) on the
-- sales function bar loads it.
INSERT INTO SeatingAreas (AreaNo, Description, MainKeyboardNo, PriceLevelNo) VALUES (1, 'Bar', 2, 1);
INSERT INTO KeyboardHead (KeyboardNo, KeyboardType, Description, ScreenMode, PriceLevel) VALUES (2, 0, 'Bar', 1, 1);
INSERT INTO KeyboardDet (KeyboardNo, PageNo, KeyCol, KeyRow, KeysRight, KeysDown, KeyType, KeyOffset, KeyText) VALUES (2, 1, 1, 1, 1, 1, 1, 102, 'Bar Tea');
INSERT INTO Functions (FunctionNo, Description, FunctionType) VALUES (208, 'Area Keyboard', 208);
INSERT INTO FunctionBarDet (KeyboardNo, PageNo, KeyCol, KeyRow, KeysRight, KeysDown, KeyType, KeyOffset, KeyText) VALUES (14, 1, 2, 6, 1, 1, 27, 208, 'Area Keyboard');
-- A gift voucher media, a plain tender (eNumMediaTypes.Cheque 19: a media of no outside system is taken as Cash, Cheque or
-- API media), and the receipt vouchers as the voucher design screen saves them:
-- voucher 1 pays 5.00 on it (VoucherType eVoucherPayment 2, its media as LinkedAdjustment; ExpireType ToDate 0),
-- voucher 2 the same but expired. Its key Redeem Voucher (eRedeemReceiptVoucher 191, numbered as its type) at (2,7).
INSERT INTO Medias (MediaNo, Description, MediaType, OpensDrawerNo) VALUES (2, 'Gift Voucher', 19, 0);
INSERT INTO ReceiptVoucherHead (VoucherNo, Description, ExpireDate, Expiredays, Enabled, LinkedAdjustment, SubTotalMin, RunFromDate, RunToDate,
  BasketGroup, IssueQtyPerBasketUsed, MaxVouchersPerLocation, IssueMaxSpend, IssueOnTransactionCount, VoucherMethod, ExpireType, VoucherType,
  OffsetValue, IssueType, TimesAllowed, TimesAllowedRule, VoucherCode, BarCodeType) VALUES
  (1, 'Voucher 5.00', '2099-12-31 00:00:00', 0, 1, 2, 0, '2020-01-01 00:00:00', '2099-12-31 00:00:00', 0, 0, 0, 0, 0, 0, 0, 2, 5, 0, 0, 0, '', 0),
  (2, 'Old Voucher', '2020-12-31 00:00:00', 0, 1, 2, 0, '2020-01-01 00:00:00', '2020-12-31 00:00:00', 0, 0, 0, 0, 0, 0, 0, 2, 5, 0, 0, 0, '', 0);
INSERT INTO Functions (FunctionNo, Description, FunctionType) VALUES (191, 'Redeem Voucher', 191);
INSERT INTO FunctionBarDet (KeyboardNo, PageNo, KeyCol, KeyRow, KeysRight, KeysDown, KeyType, KeyOffset, KeyText) VALUES (14, 1, 2, 7, 1, 1, 27, 191, 'Redeem Voucher');
-- Receipt History (eReceiptHistory 188) and Void Tran (eVoidTran 275), numbered as their types, at (1,8) and (2,8).
INSERT INTO Functions (FunctionNo, Description, FunctionType) VALUES (188, 'Receipt History', 188), (275, 'Void Tran', 275);
INSERT INTO FunctionBarDet (KeyboardNo, PageNo, KeyCol, KeyRow, KeysRight, KeysDown, KeyType, KeyOffset, KeyText) VALUES
  (14, 1, 1, 8, 1, 1, 27, 188, 'Receipt History'), (14, 1, 2, 8, 1, 1, 27, 275, 'Void Tran');
-- Every key as the keyboard setup screens save one (KeyColour and TextColour as ARGB, its font): steel blue, white text, Arial 10.
UPDATE KeyboardDet SET KeyColour = -12156236, TextColour = -1, FontFamily = 'Arial', FontSize = 10;
UPDATE FunctionBarDet SET KeyColour = -12156236, TextColour = -1, FontFamily = 'Arial', FontSize = 10;
UPDATE ReportsKeybDet SET KeyColour = -12156236, TextColour = -1, FontFamily = 'Arial', FontSize = 10;
-- Each report line shows its total (ShowTotal). Report 3, X Level 2, reads level 2; its sales line is titled Drinks with its
-- quantities hidden (HideQty), then the PLUs and the paid ins and outs (eNumReports PAID_IN_OUT 28). The X report prints 2 copies,
-- and Print X (ePrintReport 179, DropDownValue1 its copies, DropDownValue2 the batch report) prints it; both keys on reports keyboard 1.
UPDATE BatchReportsDet SET ShowTotal = 1;
UPDATE BatchReportsHead SET PrintReportCopies = 2 WHERE ReportNo = 1;
INSERT INTO BatchReportsHead (ReportNo, Description, LevelNo, ZClearLevel, ViewType, PrintReportCopies) VALUES (3, 'X Level 2', 2, 0, 1, 1);
INSERT INTO BatchReportsDet (ReportNo, ReportSeq, ReportType, ReportOffset, ReportSubOffset, ReportSubOffset2, ReportDesc, HideQty, ShowTotal) VALUES
  (3, 1, 33, -1, -1, -1, 'Drinks', 1, 1), (3, 2, 32, -1, -1, -1, '', 0, 1), (3, 3, 28, -1, -1, -1, '', 0, 1);
INSERT INTO Functions (FunctionNo, Description, FunctionType, DropDownValue1, DropDownValue2) VALUES (14, 'Print X', 179, 1, 1);
INSERT INTO ReportsKeybDet (KeyboardNo, PageNo, KeyCol, KeyRow, KeysRight, KeysDown, KeyType, KeyOffset, KeyText, KeyColour, TextColour, FontFamily, FontSize) VALUES
  (1, 1, 1, 2, 1, 1, 54, 3, 'X Level 2', -12156236, -1, 'Arial', 10), (1, 1, 2, 2, 1, 1, 27, 14, 'Print X', -12156236, -1, 'Arial', 10);
-- Paid In (ePaidIn 159) and Paid Out (ePaidOut 160), numbered as their types, on the sales function bar (row 9).
INSERT INTO Functions (FunctionNo, Description, FunctionType) VALUES (159, 'Paid In', 159), (160, 'Paid Out', 160);
INSERT INTO FunctionBarDet (KeyboardNo, PageNo, KeyCol, KeyRow, KeysRight, KeysDown, KeyType, KeyOffset, KeyText, KeyColour, TextColour, FontFamily, FontSize) VALUES
  (14, 1, 1, 9, 1, 1, 27, 159, 'Paid In', -12156236, -1, 'Arial', 10), (14, 1, 2, 9, 1, 1, 27, 160, 'Paid Out', -12156236, -1, 'Arial', 10);
-- A muffin at 2.00 on sales keyboard 1 (row 4), whose stock the tests count down.
INSERT INTO PLUS (PLUNo, Description, SalesGroupNo, TaxCode) VALUES (141, 'Muffin', 1, 1);
INSERT INTO PluPrices (PLUNo, Price, CondimentPrice, PriceLevel, ModifierNo) VALUES (141, 2.00, 0, 1, 1);
INSERT INTO KeyboardDet (KeyboardNo, PageNo, KeyCol, KeyRow, KeysRight, KeysDown, KeyType, KeyOffset, KeyText, KeyColour, TextColour, FontFamily, FontSize)
  VALUES (1, 1, 1, 4, 1, 1, 1, 141, 'Muffin', -12156236, -1, 'Arial', 10);
-- A message PLU (Flag2 eFlag2.MessagePLU 128), listed on the messages keyboard that a message PLU key opens.
INSERT INTO PLUS (PLUNo, Description, SalesGroupNo, TaxCode, Flag2) VALUES (150, 'Table Ready', 1, 1, 128);
-- Job 1, Barista (a reason code of eReasonCodes.eJobCode 5), the job the clerks clock on to.
INSERT INTO ReasonCodes (ReasonType, ReasonNo, Description) VALUES (5, 1, 'Barista');
-- A Como loyalty media (eNumMediaTypes.ComoLoyaltyMedia 20) and its key on the sales function bar (eMedia 53) at (1,10).
INSERT INTO Medias (MediaNo, Description, MediaType, OpensDrawerNo) VALUES (5, 'Como', 20, 0);
INSERT INTO FunctionBarDet (KeyboardNo, PageNo, KeyCol, KeyRow, KeysRight, KeysDown, KeyType, KeyOffset, KeyText, KeyColour, TextColour, FontFamily, FontSize)
  VALUES (14, 1, 1, 10, 1, 1, 53, 5, 'Como', -12156236, -1, 'Arial', 10);
-- A card media (eNumMediaTypes.EFTMedia 77) taken on the eService card terminal: EFTDevices EFTSystem eeService 14 over
-- eCommsType.eTCPIP 1 at 127.0.0.1 (its port the test's), EFTPrinting eUsePosPrinter 3 (its receipts on the till's
-- printer), EftMode eEftModeCreditSale 0; its key Card at (2,10).
INSERT INTO Medias (MediaNo, Description, MediaType, OpensDrawerNo) VALUES (9, 'Card', 77, 0);
INSERT INTO EFTDevices (EFTNo, Description, EFTSystem, CommsType, IPAddress, PortNo, EFTPrinting, EftMode, LogoffType) VALUES (1, 'eService', 14, 1, '127.0.0.1', 0, 3, 0, 0);
INSERT INTO FunctionBarDet (KeyboardNo, PageNo, KeyCol, KeyRow, KeysRight, KeysDown, KeyType, KeyOffset, KeyText, KeyColour, TextColour, FontFamily, FontSize)
  VALUES (14, 1, 2, 10, 1, 1, 53, 9, 'Card', -12156236, -1, 'Arial', 10);
-- The condiment function bar (eFunctionBarTypes.ePluCondiment 3): the condiment list keys Prev (eCondListPrev 54), Next
-- (eCondListNext 52) and Cond OK (eCondListOK 53), numbered as their types; and a second condiment list, keyboard 21 (sweet,
-- one sugar at most), which a test gives the latte.
INSERT INTO Functions (FunctionNo, Description, FunctionType) VALUES (52, 'Next', 52), (53, 'Cond OK', 53), (54, 'Prev', 54);
INSERT INTO FunctionBarDet (KeyboardNo, PageNo, KeyCol, KeyRow, KeysRight, KeysDown, KeyType, KeyOffset, KeyText, KeyColour, TextColour, FontFamily, FontSize) VALUES
  (3, 1, 1, 1, 1, 1, 27, 54, 'Prev', -12156236, -1, 'Arial', 10), (3, 1, 2, 1, 1, 1, 27, 52, 'Next', -12156236, -1, 'Arial', 10),
  (3, 1, 1, 2, 1, 1, 27, 53, 'Cond OK', -12156236, -1, 'Arial', 10);
INSERT INTO PLUS (PLUNo, Description, SalesGroupNo, TaxCode) VALUES (106, 'Sugar', 1, 1);
INSERT INTO PluPrices (PLUNo, Price, CondimentPrice, PriceLevel, ModifierNo) VALUES (106, 0.10, 0.10, 1, 1);
INSERT INTO KeyboardHead (KeyboardNo, KeyboardType, Description, ScreenMode, PriceLevel, MinItems, MaxItems) VALUES (21, 0, 'Sweet', 1, 0, 0, 1);
INSERT INTO KeyboardDet (KeyboardNo, PageNo, KeyCol, KeyRow, KeysRight, KeysDown, KeyType, KeyOffset, KeyText, KeyColour, TextColour, FontFamily, FontSize)
  VALUES (21, 1, 1, 1, 1, 1, 1, 106, 'Sugar', -12156236, -1, 'Arial', 10);
