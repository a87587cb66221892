-- FITSPOS: the main (local POS) database of AP03.
-- Tables and columns are the ones the SQL in src/*.vb and the table-record classes use.
-- Identifiers are unquoted (PostgreSQL folds them to lower case, the code's mixed case matches).
-- Text columns default to '' and amounts to 0, because the code tests `Col = ''` and reads
-- fields into String variables without a DBNull check. Date columns that the code compares with
-- '' (PO_H.ShipDate) or fills with clock text (BillTime, OrderTime, ShipTime) are varchar; the
-- business dates (OPDate, OrderDate, CheckDate, TxnDate ...) are date and stay NULL while a row is
-- open ("OPDate is NULL" marks the open rows).

SET client_encoding = 'UTF8';

-- The code concatenates text with "+" (SQL Server style), e.g. ItemName = ItemName + '[退]'.
CREATE FUNCTION fits_textcat(text, text) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1 || $2';
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = fits_textcat);

---------------------------------------------------------------- system tables
CREATE TABLE xxPARAM (
    ParamID     varchar(60) PRIMARY KEY,
    ParamValue  varchar(400) DEFAULT '',
    Remark      varchar(400) DEFAULT '',
    UpdDate     timestamp DEFAULT LOCALTIMESTAMP(0)
);

CREATE TABLE xxCODE (
    RNo         serial PRIMARY KEY,
    CodeType    varchar(60) NOT NULL DEFAULT '',
    Code        varchar(60) NOT NULL DEFAULT '',
    Dscp        varchar(200) DEFAULT '',
    Remark      varchar(400) DEFAULT '',
    ProgCode    varchar(60) DEFAULT '',
    FileDate    timestamp DEFAULT LOCALTIMESTAMP(0),
    UpdDate     timestamp
);
CREATE INDEX xxcode_type ON xxCODE (CodeType, Code);

-- serial numbers of FitsConnection.GetNextXXNo (INSERT ... ON CONFLICT (NoType, NoKey))
CREATE TABLE xxNO (
    NoType      varchar(20) NOT NULL,
    NoKey       varchar(40) NOT NULL,
    SeqNo       integer NOT NULL DEFAULT 0,
    PRIMARY KEY (NoType, NoKey)
);

-- users of the login (fmAPLogin): the code itself names no user table
CREATE TABLE xxUSER (
    UserID      varchar(20) PRIMARY KEY,
    UserName    varchar(60) DEFAULT '',
    Pwd         varchar(100) DEFAULT '',
    GrpID       varchar(20) DEFAULT ''
);

CREATE TABLE xxAPLOG (
    RNo         serial PRIMARY KEY,
    UserID      varchar(20) DEFAULT '',
    LoginWS     varchar(40) DEFAULT '',
    ProgID      varchar(60) DEFAULT '',
    ActionID    varchar(60) DEFAULT '',
    LogMsg      varchar(2000) DEFAULT '',
    Remark      varchar(2000) DEFAULT '',
    FileDate    timestamp DEFAULT LOCALTIMESTAMP(0)
);

CREATE TABLE SHIFT (
    ShiftID     varchar(10) PRIMARY KEY,
    ShiftName   varchar(40) DEFAULT ''
);

---------------------------------------------------------------- floor
CREATE TABLE TBLAREA (
    AreaNo      integer PRIMARY KEY,
    AreaName    varchar(40) DEFAULT ''
);

CREATE TABLE TBLINFO (
    RNo         serial PRIMARY KEY,
    AreaNo      integer NOT NULL DEFAULT 0,
    TblNo       integer NOT NULL DEFAULT 0,
    TblName     varchar(40) NOT NULL DEFAULT '',
    TblType     varchar(10) DEFAULT '',
    TblSeat     integer DEFAULT 0,
    SeqCount    integer DEFAULT 0,          -- -1 reserved/held, 0 free, n open orders
    Status      varchar(40) DEFAULT '',
    Remark      varchar(200) DEFAULT '',
    RoomPrice   numeric(14,2) DEFAULT 0,    -- minimum charge
    RoomPriceS  numeric(14,2) DEFAULT 0,
    MiscFeeS    numeric(14,2) DEFAULT 0,
    DispLeft    integer DEFAULT 0,          -- 0: laid out on the grid
    DispTop     integer DEFAULT 0,
    DispWidth   integer DEFAULT 0,
    DispHeight  integer DEFAULT 0,
    FileDate    timestamp DEFAULT LOCALTIMESTAMP(0),
    UpdDate     timestamp
);

---------------------------------------------------------------- menu
CREATE TABLE MENUTYPE (
    RNo         serial PRIMARY KEY,
    TypeNo      integer NOT NULL,
    TypeName    varchar(60) DEFAULT '',
    Remark      varchar(200) DEFAULT '',
    Price1Cap   varchar(20) DEFAULT '',
    Price2Cap   varchar(20) DEFAULT '',
    Price3Cap   varchar(20) DEFAULT '',
    Discount    numeric(14,2) DEFAULT 0
);

CREATE TABLE MENUITEM (
    RNo         serial PRIMARY KEY,
    TypeNo      integer NOT NULL DEFAULT 0,
    ItemNo      integer NOT NULL DEFAULT 0,
    ItemCode    varchar(40) DEFAULT '',
    ItemName    varchar(100) NOT NULL DEFAULT '',
    ItemType    varchar(10) DEFAULT '',
    KPType      varchar(20) DEFAULT '',     -- kitchen printer; leading '-' = sold out
    Price1      numeric(14,2) DEFAULT 0,
    Price2      numeric(14,2) DEFAULT 0,
    Price3      numeric(14,2) DEFAULT 0,
    CtrlFlag    varchar(40) DEFAULT '',
    OpenCode    varchar(10) DEFAULT '',     -- Y: open price
    AvailTime   varchar(40) DEFAULT '',
    AvailQty    numeric(14,2) DEFAULT 0,
    ImgFile     varchar(200) DEFAULT '',
    Remark      varchar(200) DEFAULT ''
);

CREATE TABLE MENUNOTE (
    RNo         serial PRIMARY KEY,
    TypeNo      integer NOT NULL DEFAULT 0,
    ListNo      integer NOT NULL DEFAULT 0,
    ItemNote    varchar(100) DEFAULT '',
    Remark      varchar(200) DEFAULT ''
);

---------------------------------------------------------------- orders and checks
CREATE TABLE ORDERH (
    RNo         serial PRIMARY KEY,
    OrderPID    varchar(40) NOT NULL DEFAULT '',
    TblName     varchar(40) DEFAULT '',
    TblSeq      integer DEFAULT 0,
    AreaNo      integer DEFAULT 0,
    TblNo       integer DEFAULT 0,
    CustTotal   integer DEFAULT 0,
    CustCount01 integer DEFAULT 0,
    CustCount02 integer DEFAULT 0,
    CustCount03 integer DEFAULT 0,
    CustCount04 integer DEFAULT 0,
    OrderAmt    numeric(14,2) DEFAULT 0,
    CheckNo     varchar(40) DEFAULT '',
    BillTime    varchar(20) DEFAULT '',     -- HH:mm text, '' while open
    ServID      varchar(20) DEFAULT '',
    OrderDate   date,
    OPDate      date,
    POSID       varchar(20) DEFAULT '',
    StoreID     varchar(20) DEFAULT '',
    UserID      varchar(20) DEFAULT '',
    Remark      varchar(400) DEFAULT '',
    FileDate    timestamp DEFAULT LOCALTIMESTAMP(0),
    UpdDate     timestamp
);
CREATE INDEX orderh_pid ON ORDERH (OrderPID);

CREATE TABLE ORDERI (
    RNo         serial PRIMARY KEY,
    OrderPID    varchar(40) DEFAULT '',
    ListNo      integer DEFAULT 0,
    TblName     varchar(40) DEFAULT '',
    TblSeq      integer DEFAULT 0,
    TypeNo      integer DEFAULT 0,
    ItemCode    varchar(40) DEFAULT '',
    ItemName    varchar(200) DEFAULT '',
    ItemType    varchar(10) DEFAULT '',
    ItemRemark  varchar(400) DEFAULT '',
    CtrlFlag    varchar(40) DEFAULT '',
    Qty         numeric(14,2) DEFAULT 0,
    Price       numeric(14,2) DEFAULT 0,
    PriceCap    varchar(20) DEFAULT '',
    PriceType   varchar(10) DEFAULT '',
    Amt         numeric(14,2) DEFAULT 0,
    KPType      varchar(20) DEFAULT '',
    RefKPType   varchar(20) DEFAULT '',
    KPort       varchar(40) DEFAULT '',
    KPMark      varchar(10) DEFAULT '',
    KSMark      varchar(10) DEFAULT '',
    ServType    varchar(10) DEFAULT '',
    DelMark     varchar(10) DEFAULT '',
    RefCheckNo  varchar(40) DEFAULT '',
    CheckNo     varchar(40) DEFAULT '',
    CustNo      varchar(40) DEFAULT '',
    OrderDate   date,
    OrderTime   varchar(20) DEFAULT '',     -- HH:mm[:ss] text
    OrderUserID varchar(20) DEFAULT '',
    OPDate      date,
    POSID       varchar(20) DEFAULT '',
    StoreID     varchar(20) DEFAULT '',
    UserID      varchar(20) DEFAULT '',
    Remark      varchar(400) DEFAULT '',
    FileDate    timestamp DEFAULT LOCALTIMESTAMP(0),
    UpdDate     timestamp
);
CREATE INDEX orderi_pid ON ORDERI (OrderPID);
CREATE INDEX orderi_ref ON ORDERI (RefCheckNo);

CREATE TABLE OCHECK (
    RNo         serial PRIMARY KEY,
    CheckNo     varchar(40) NOT NULL DEFAULT '',
    CheckDate   date,
    BillTime    varchar(20) DEFAULT '',     -- HH:mm text, '' while not paid
    ShiftID     varchar(10) DEFAULT '',
    ShiftName   varchar(40) DEFAULT '',
    ServID      varchar(20) DEFAULT '',
    CustNo      varchar(40) DEFAULT '',
    VIPNo       varchar(40) DEFAULT '',
    CustTotal   integer DEFAULT 0,
    CustCount01 integer DEFAULT 0,
    CustCount02 integer DEFAULT 0,
    CustCount03 integer DEFAULT 0,
    CustCount04 integer DEFAULT 0,
    OrderAmt    numeric(14,2) DEFAULT 0,
    Service     numeric(14,2) DEFAULT 0,
    Discount    numeric(14,2) DEFAULT 0,
    Tax         numeric(14,2) DEFAULT 0,
    DeductAmt   numeric(14,2) DEFAULT 0,
    CheckAmt    numeric(14,2) DEFAULT 0,
    CashAmt     numeric(14,2) DEFAULT 0,
    PayType     varchar(20) DEFAULT '',
    PayAmt1     numeric(14,2) DEFAULT 0,
    PayAmt2     numeric(14,2) DEFAULT 0,
    PayAmt3     numeric(14,2) DEFAULT 0,
    PayAmt4     numeric(14,2) DEFAULT 0,
    DelMark     varchar(10) DEFAULT '',
    OPDate      date,
    POSID       varchar(20) DEFAULT '',
    StoreID     varchar(20) DEFAULT '',
    UserID      varchar(20) DEFAULT '',
    Remark      varchar(400) DEFAULT '',
    FileDate    timestamp DEFAULT LOCALTIMESTAMP(0),
    UpdDate     timestamp
);
CREATE INDEX ocheck_no ON OCHECK (CheckNo);

CREATE TABLE M_CHECK (
    RNo         serial PRIMARY KEY,
    OPDate      date,
    UserID      varchar(20) DEFAULT '',
    CustTotal   integer DEFAULT 0,
    OrderAmt    numeric(14,2) DEFAULT 0,
    Service     numeric(14,2) DEFAULT 0,
    Discount    numeric(14,2) DEFAULT 0,
    Tax         numeric(14,2) DEFAULT 0,
    CheckAmt    numeric(14,2) DEFAULT 0,
    CashAmt     numeric(14,2) DEFAULT 0,
    CardAmt     numeric(14,2) DEFAULT 0,
    OtherAmt    numeric(14,2) DEFAULT 0,
    PPayAmt     numeric(14,2) DEFAULT 0,
    SignAmt     numeric(14,2) DEFAULT 0,
    Remark      varchar(400) DEFAULT '',
    FileDate    timestamp DEFAULT LOCALTIMESTAMP(0),
    UpdDate     timestamp
);

---------------------------------------------------------------- invoices
CREATE TABLE INVOICE (
    RNo         serial PRIMARY KEY,
    InvNo       varchar(20) DEFAULT '',
    InvDate     date,
    InvMonth    varchar(10) DEFAULT '',
    InvType     varchar(10) DEFAULT '',
    CheckNo     varchar(40) DEFAULT '',
    BNo         varchar(20) DEFAULT '',     -- buyer's tax ID
    CardType    varchar(40) DEFAULT '',
    InvAmt      numeric(14,2) DEFAULT 0,
    SCharge     numeric(14,2) DEFAULT 0,
    DelMark     varchar(10) DEFAULT '',
    OPDate      date,
    POSID       varchar(20) DEFAULT '',
    StoreID     varchar(20) DEFAULT '',
    UserID      varchar(20) DEFAULT '',
    Remark      varchar(400) DEFAULT '',
    FileDate    timestamp DEFAULT LOCALTIMESTAMP(0),
    UpdDate     timestamp
);
CREATE INDEX invoice_no ON INVOICE (InvNo);

CREATE TABLE INVE (
    RNo         serial PRIMARY KEY,
    InvNo       varchar(20) DEFAULT '',
    ListNo      integer DEFAULT 0,
    LineType    varchar(10) DEFAULT '',
    LineText    varchar(400) DEFAULT '',
    OPDate      date
);

---------------------------------------------------------------- pre-orders / online orders
CREATE TABLE PO_H (
    RNo         serial PRIMARY KEY,
    OrderNo     varchar(40) NOT NULL DEFAULT '',
    OrderType   varchar(10) DEFAULT '',
    OrderDate   date,
    Status      varchar(20) DEFAULT '',
    SourceID    varchar(20) DEFAULT '',
    AreaCode    varchar(20) DEFAULT '',
    Amt         numeric(14,2) DEFAULT 0,
    PayedAmt    numeric(14,2) DEFAULT 0,
    Discount    numeric(14,2) DEFAULT 0,
    MiscAmt     numeric(14,2) DEFAULT 0,
    PayType     varchar(20) DEFAULT '',
    CustName    varchar(100) DEFAULT '',
    TEL1        varchar(40) DEFAULT '',
    TEL2        varchar(40) DEFAULT '',
    VIPNo       varchar(40) DEFAULT '',
    ShipCustName varchar(100) DEFAULT '',
    ShipTEL1    varchar(40) DEFAULT '',
    ShipTEL2    varchar(40) DEFAULT '',
    ShipAddr    varchar(200) DEFAULT '',
    ShipDate    varchar(20) DEFAULT '',     -- date text in the form of gOPDate; compared with ''
    ShipTime    varchar(20) DEFAULT '',
    ShipTerm    varchar(20) DEFAULT '',
    UBNo        varchar(20) DEFAULT '',
    INVCustName varchar(100) DEFAULT '',
    InvType     varchar(10) DEFAULT '',
    InvMark     varchar(40) DEFAULT '',
    StoreID     varchar(20) DEFAULT '',
    UserID      varchar(20) DEFAULT '',
    UpdUserID   varchar(40) DEFAULT '',     -- the user, then "<" / ">" and the check numbers of its deposit and pick-up
    Remark      varchar(400) DEFAULT '',
    FileDate    timestamp DEFAULT LOCALTIMESTAMP(0),
    UpdDate     timestamp
);
CREATE INDEX po_h_no ON PO_H (OrderNo);

CREATE TABLE PO_I (
    RNo         serial PRIMARY KEY,
    OrderNo     varchar(40) NOT NULL DEFAULT '',
    OrderType   varchar(10) DEFAULT '',
    OrderDate   date,
    ListNo      integer DEFAULT 0,
    TypeNo      integer DEFAULT 0,
    ItemCode    varchar(40) DEFAULT '',
    ItemName    varchar(200) DEFAULT '',
    ItemType    varchar(10) DEFAULT '',
    KPType      varchar(20) DEFAULT '',
    Qty         numeric(14,2) DEFAULT 0,
    Price       numeric(14,2) DEFAULT 0,
    PriceCap    varchar(20) DEFAULT '',
    PriceType   varchar(10) DEFAULT '',
    Amt         numeric(14,2) DEFAULT 0,
    DelMark     varchar(10) DEFAULT '',
    AreaCode    varchar(20) DEFAULT '',
    ShipDate    varchar(20) DEFAULT '',
    ShipTime    varchar(20) DEFAULT '',
    SourceID    varchar(20) DEFAULT '',
    StoreID     varchar(20) DEFAULT '',
    POSID       varchar(20) DEFAULT '',
    UserID      varchar(20) DEFAULT '',
    Remark      varchar(400) DEFAULT '',
    FileDate    timestamp DEFAULT LOCALTIMESTAMP(0)
);
CREATE INDEX po_i_no ON PO_I (OrderNo);

---------------------------------------------------------------- members, cards, logs
CREATE TABLE CUST (
    RNo         serial PRIMARY KEY,
    CustNo      varchar(40) NOT NULL DEFAULT '',
    CustName    varchar(100) DEFAULT '',
    CustSName   varchar(60) DEFAULT '',
    CustSex     varchar(10) DEFAULT '',
    CustMark    varchar(20) DEFAULT '',
    IDNo        varchar(20) DEFAULT '',
    BirthDate   date,
    Tel         varchar(40) DEFAULT '',
    Tel1        varchar(40) DEFAULT '',
    Tel2        varchar(40) DEFAULT '',
    Mobile      varchar(40) DEFAULT '',
    Fax         varchar(40) DEFAULT '',
    EMail       varchar(100) DEFAULT '',
    WWW         varchar(100) DEFAULT '',
    Contact     varchar(60) DEFAULT '',
    Dept        varchar(60) DEFAULT '',
    Title       varchar(60) DEFAULT '',
    Zip         varchar(10) DEFAULT '',
    BillAddr1   varchar(200) DEFAULT '',
    BillAddr2   varchar(200) DEFAULT '',
    BNo         varchar(20) DEFAULT '',
    IsuDate     date,
    FirstDate   date,
    LastDate    date,
    GoodThru    date,
    DiscRate    numeric(14,2) DEFAULT 0,
    TPoint      numeric(14,2) DEFAULT 0,
    PointValidDate date,
    PreAmt      numeric(14,2) DEFAULT 0,
    TBonusAmt   numeric(14,2) DEFAULT 0,
    BonusAmtValidDate date,
    TotalAmt    numeric(14,2) DEFAULT 0,
    OldCustNo   varchar(40) DEFAULT '',
    FmComID     varchar(20) DEFAULT '',
    Remark      varchar(400) DEFAULT '',
    Remark1     varchar(400) DEFAULT '',
    Remark2     varchar(400) DEFAULT '',
    UserID      varchar(20) DEFAULT '',
    UpdUserID   varchar(20) DEFAULT '',
    FileDate    timestamp DEFAULT LOCALTIMESTAMP(0),
    UpdDate     timestamp
);
CREATE INDEX cust_no ON CUST (CustNo);

CREATE TABLE VIPPOINTI (
    RNo         serial PRIMARY KEY,
    VIPNo       varchar(40) DEFAULT '',
    VIPName     varchar(100) DEFAULT '',
    ItemType    varchar(20) DEFAULT '',
    Point       numeric(14,2) DEFAULT 0,
    TransDate   date,
    Remark      varchar(400) DEFAULT '',
    FileDate    timestamp DEFAULT LOCALTIMESTAMP(0)
);

CREATE TABLE VCARDLOG (
    RNo         serial PRIMARY KEY,
    RefCheckNo  varchar(40) DEFAULT '',
    TxnType     varchar(60) DEFAULT '',
    CardNo      varchar(100) DEFAULT '',
    TxnAmt      numeric(14,2) DEFAULT 0,
    TxnPoint    numeric(14,2) DEFAULT 0,
    TxnDate     date,
    TxnDept     varchar(60) DEFAULT '',
    POSID       varchar(20) DEFAULT '',
    UserID      varchar(20) DEFAULT '',
    Remark      varchar(2000) DEFAULT '',
    FileDate    timestamp DEFAULT LOCALTIMESTAMP(0)
);

CREATE TABLE UCARDLOG2 (
    RNo         serial PRIMARY KEY,
    StoreID     varchar(20) DEFAULT '',
    OPDate      date,
    TxnType     varchar(20) DEFAULT '',
    CardID      varchar(40) DEFAULT '',
    DeviceID    varchar(40) DEFAULT '',
    TxnSeq      bigint DEFAULT 0,
    TxnAmt      numeric(14,2) DEFAULT 0,
    BalanceAmt  numeric(14,2) DEFAULT 0,
    TxnDateTime varchar(40) DEFAULT '',
    RefNo       varchar(40) DEFAULT '',
    LogData     text DEFAULT '',
    AddAmtLog   text DEFAULT '',
    POSID       varchar(20) DEFAULT '',
    UserID      varchar(20) DEFAULT '',
    Remark      varchar(400) DEFAULT '',
    FileDate    timestamp DEFAULT LOCALTIMESTAMP(0)
);

CREATE TABLE PUNCHCARD (
    RNo         serial PRIMARY KEY,
    OPDate      date,
    ListNo      integer DEFAULT 0,
    GrpID       varchar(20) DEFAULT '',
    UserID      varchar(20) DEFAULT '',
    UserName    varchar(60) DEFAULT '',
    CardTime1   varchar(20) DEFAULT '',
    CardTime2   varchar(20) DEFAULT '',
    CardTime3   varchar(20) DEFAULT '',
    CardTime4   varchar(20) DEFAULT '',
    CardTime5   varchar(20) DEFAULT '',
    CardTime6   varchar(20) DEFAULT '',
    WorkHour    numeric(14,2) DEFAULT 0,
    CheckFlag   varchar(10) DEFAULT '',
    Remark      varchar(400) DEFAULT '',
    FileDate    timestamp DEFAULT LOCALTIMESTAMP(0),
    UpdDate     timestamp
);

-- promotions (IXLATO_Promo; reloaded from a text file by the daily close)
CREATE TABLE PROMOL2 (
    RNo         serial PRIMARY KEY,
    StoreID     varchar(20) DEFAULT '',
    PromoName   varchar(100) DEFAULT '',
    PromoType   varchar(20) DEFAULT '',
    PDateB      date,
    PDateE      date,
    MatchItem   varchar(200) DEFAULT '',
    MatchGroup  varchar(40) DEFAULT '',
    MatchQty    numeric(14,2) DEFAULT 0,
    CheckItem   varchar(200) DEFAULT '',
    CheckGroup  varchar(40) DEFAULT '',
    PriceCode   varchar(20) DEFAULT '',
    Remark      varchar(400) DEFAULT ''
);

---------------------------------------------------------------- seed data
-- Parameters (xxPARAM). OPDate is a placeholder: the start sets the business date; it has to
-- parse as a date (CVDate) and is written in the form of gOPDate (yyyy/MM/dd).
INSERT INTO xxPARAM (ParamID, ParamValue, Remark) VALUES
 ('OPDate',          to_char(current_date, 'YYYY/MM/DD'), '營業日'),
 ('TableService',    'N',         'Y: table service (floor map fmTblInfo), N: counter (fmAP03)'),
 ('CustApp',         '',          'customer-specific variant, empty = standard'),
 ('CalcService',     'N',         'Y: service charge'),
 ('ServiceRate',     '10%',       'service charge rate'),
 ('CalcPromo',       'N',         ''),
 ('CheckMode',       '1',         '2: confirm the bill in fmCheck'),
 ('TblHold',         '',          'P: hold to PO_H/PO_I (pre-order), empty: hold file'),
 ('TblHoldPrint',    'N',         ''),
 ('VIPHost',         '127.0.0.1', 'host of the FITSCRM member database'),
 ('TKHost',          '127.0.0.1', 'host of the BHQ ticket database'),
 ('TKHost_Port',     '5432',      ''),
 ('TKAPID',          '',          'ticket/point API (OCBS, TAOD ...), empty = none'),
 ('PrintOrderOFF',   'N',         'Y: no kitchen/order slip'),
 ('PrintCheckOFF',   'N',         'Y: no bill slip'),
 ('PrintLabelOFF',   'Y',         'Y: no labels'),
 ('PrintOrderCopy',  '1',         ''),
 ('PrintCheckCopy',  '1',         ''),
 ('PrintPackCopy',   '0',         ''),
 ('ShowMPOStatus',   'N',         ''),
 ('DiscountPassword','',          'empty: discounts without password'),
 ('InputCustCount',  'N',         ''),
 ('InputCustCheck',  'N',         ''),
 ('UseJoinCheck',    'Y',         ''),
 ('UseSplitCheck',   'Y',         ''),
 ('UseItemDiscount', 'Y',         ''),
 ('UseMultiDiscount','Y',         ''),
 ('UseItemDO',       'Y',         ''),
 ('UseItemUpDn',     'Y',         ''),
 ('UseChangeItem',   'Y',         ''),
 ('UseDrawLine',     'Y',         ''),
 ('UsePayExt',       'N',         ''),
 ('MenuItemRow',     '5',         ''),
 ('MenuTypeRow',     '2',         ''),
 ('MenuNoteRow',     '1',         ''),
 ('POSDefTblNo',     '1',         'default table (QS)'),
 ('InvE',            'N',         'Y: e-invoice'),
 ('AmtFmt',          '#,##0',     ''),
 ('CorpName',        'AP03 Test Restaurant', ''),
 ('CustName',        'AP03 Test Restaurant', ''),
 ('FuncA',           '',          ''),
 ('FuncB',           '',          ''),
 ('JKOSID',          'JK001',     '街口支付 store code'),
 ('UPayType',        'Y',         'Y: 悠遊付 through CTK'),
 ('IPASS_StoreID',   'IP001',     'IPASS MONEY store code');

-- Codes (xxCODE). PayType: codes 1-4 are the main pay types (captions of OCHECK.PayAmt1..4),
-- 5-8 the further pay buttons; cash is the CashAmt column and has no code. Remark 'X' hides a code.
INSERT INTO xxCODE (CodeType, Code, Dscp, Remark) VALUES
 ('PayType', '1', '信用卡',   ''),
 ('PayType', '2', 'LINE Pay', ''),
 ('PayType', '3', '街口支付', ''),
 ('PayType', '4', '禮券',     ''),
 ('PayType', '5', '銀聯卡',   ''),
 ('PayType', '6', '悠遊卡3',  ''),
 ('PayType', '7', '悠遊付',   ''),
 ('PayType', '8', 'IPASSMONEY', ''),
 ('CardType', 'VISA',   'VISA',   ''),
 ('CardType', 'MASTER', 'MASTER', ''),
 ('CardType', 'JCB',    'JCB',    ''),
 ('Discount', '95%', '95折', ''),
 ('Discount', '90%', '9折',  ''),
 ('Discount', '80%', '8折',  ''),
 ('DiscTrim', '01', '取整折讓', ''),
 ('FreeTypeCode', '01', '招待', ''),
 ('FREETYPE',     '02', '試吃', ''),
 ('RETURNCODE', '01', '客人取消', ''),
 ('RETURNCODE', '02', '出餐太慢', ''),
 ('CustType', '01', '一般', ''),
 ('KPType', 'A', '廚房', ''),
 ('KPType', 'B', '吧台', ''),
 -- DRADAVEX member types: a member whose tags (CTK VIPQUERY) hold the code is uploaded with 0 points
 ('DRADAVEXCustType', 'STAFF', '員工', '');

-- Login user ADMIN, password 1234. The login compares IDCryptB(typed password) with xxUSER.Pwd:
-- the upper-case hex SHA-256 of the password.
INSERT INTO xxUSER (UserID, UserName, Pwd, GrpID) VALUES
 ('ADMIN', '系統管理員', upper(encode(sha256(convert_to('1234', 'UTF8')), 'hex')), 'ADMIN');

-- A member of this store (CUST, looked up by the 會員 button): 10% off.
INSERT INTO CUST (CustNo, CustName, Tel1, Mobile, DiscRate, FmComID) VALUES
 ('M0001', '王小明', '0223456789', '0912345678', 90, '');

INSERT INTO SHIFT (ShiftID, ShiftName) VALUES ('1', '早班'), ('2', '晚班');

INSERT INTO TBLAREA (AreaNo, AreaName) VALUES (1, '一樓'), (2, '二樓');

-- Tables: DispTop/DispLeft 0 = laid out on the grid by TblNo.
INSERT INTO TBLINFO (AreaNo, TblNo, TblName, TblType, TblSeat, SeqCount) VALUES
 (1, 1, 'A1', '', 4, 0),
 (1, 2, 'A2', '', 4, 0),
 (1, 3, 'A3', '', 2, 0),
 (1, 4, 'A4', 'r', 6, 0),
 (1, 5, '外帶', '', 0, 0),
 (2, 1, 'B1', '', 4, 0),
 (2, 2, 'B2', '', 8, 0),
 (1, 21, 'G3A', '', 4, 0),
 (1, 22, 'G3B', '', 4, 0),
 (1, 23, '外送+', '', 0, 0),
 (2, 11, 'G2A', '', 4, 0),
 (2, 12, 'G2B', '', 4, 0),
 (2, 13, 'G2C', '', 4, 0),
 (2, 14, '外帶G2', '', 0, 0);

-- Menu. Types < 900 are the menu buttons; a type named 支付... holds the pay items.
-- MENUNOTE: notes of a menu type (TypeNo = the type); TypeNo 1001 rows are notes of one item
-- (Remark = the item name).
INSERT INTO MENUTYPE (TypeNo, TypeName, Remark, Price1Cap, Price2Cap, Price3Cap) VALUES
 (1,   '主餐', '', '大', '中', '小'),
 (2,   '飲料', '', '大', '中', '小'),
 (3,   '點心', '', '',   '',   ''),
 (901, '支付', '', '',   '',   ''),
 (8,   '功能', '', '',   '',   '');

INSERT INTO MENUITEM (TypeNo, ItemNo, ItemCode, ItemName, ItemType, KPType, Price1, Price2, Price3) VALUES
 (1, 1, 'A001', '牛肉麵',   '', 'A', 180, 160, 140),
 (1, 2, 'A002', '排骨飯',   '', 'A', 150, 0.01, 0.01),
 (1, 3, 'A003', '雞腿飯',   '', 'A', 160, 0.01, 0.01),
 (1, 4, 'A004', '炒青菜',   '', 'A', 80, 0.01, 0.01),
 (2, 1, 'B001', '紅茶',     '', 'B', 50, 40, 30),
 (2, 2, 'B002', '綠茶',     '', 'B', 50, 40, 30),
 (2, 3, 'B003', '咖啡',     '', 'B', 90, 80, 0.01),
 (3, 1, 'C001', '蛋糕',     '', 'B', 120, 0.01, 0.01),
 (3, 2, 'C002', '布丁',     '', 'B', 60, 0.01, 0.01),
 (3, 31, 'C031', '仙草凍',  '', 'B', 45, 0.01, 0.01),
 (901, 1, 'P001', '全部招待', '', '', 0, 0, 0),
 (901, 2, 'P002', '禮券',    '', '', -100, 0, 0),
 (8, 1, 'F001', '悠遊卡設定', '', '', 0, 0, 0),
 (8, 2, 'F002', '會員系統', '', '', 0, 0, 0);

-- Pay items: CtrlFlag TK = ticket redeemed through CTK, VD = member balance
-- deduction (fmDeductVIP); 儲值抵扣 = the stored-value card machine (when xxPARAM SVCTYPE is set).
INSERT INTO MENUITEM (TypeNo, ItemNo, ItemCode, ItemName, CtrlFlag, Price1) VALUES
 (901, 3, 'P003', '票券',     'TK', -100),
 (901, 4, 'P004', '會員抵扣', 'VD', 0),
 (901, 5, 'P005', '儲值抵扣', '',   0);

-- More pay items: P-10 = 10 member points (CUST.TPoint) a piece; OCBS/TAOD/12CM/LNTK/HIQ
-- coupons through CTK (OCBS and TAOD when xxPARAM TKAPID names them); TS/TU = ticket sale/use on
-- the BHQ ticket database (TKTYPE Dscp = the item name; TU without its last two characters);
-- VA = member top-up on FITSCRM, taken on the order screen (typed code P014), refused here.
INSERT INTO MENUITEM (TypeNo, ItemNo, ItemCode, ItemName, CtrlFlag, Price1) VALUES
 (901, 6,  'P006', '會員點數',         'P-10', -10),
 (901, 7,  'P007', 'OCBS點數折抵',     '',     0),
 (901, 8,  'P008', '優惠券抵用',       '',     0),
 (901, 9,  'P009', '12CM票券',         '',     0),
 (901, 10, 'P010', 'Line購好券',       '',     0),
 (901, 11, 'P011', '墨攻禮券抵扣',     '',     0),
 (901, 12, 'P012', 'Hi-Q健康禮券',     'TS',   500),
 (901, 13, 'P013', 'Hi-Q健康禮券使用', 'TU',   -500),
 (901, 14, 'P014', '會員加值',         'VA',   500);

-- Customer orders and deposits (PO_H/PO_I): menu items that fmAP03's cmdMenuItem_Click runs by
-- name (預點單 AddOrder_MPO, 預付訂金 PrePayToPO, 訂金單 AddOrderPrePay, 訂單訂金 AddOrderPayed,
-- 訂單提貨 AddOrderPO_I, 客訂單提領 PO_PICK_NoTxn, 轉訂單 CallToPO).
INSERT INTO MENUTYPE (TypeNo, TypeName, Remark, Price1Cap, Price2Cap, Price3Cap) VALUES
 (35, '訂單', '', '', '', '');
INSERT INTO MENUITEM (TypeNo, ItemNo, ItemCode, ItemName, ItemType, KPType, Price1, Price2, Price3) VALUES
 (35, 1, 'PO01', '預點單',     '', '', 0, 0, 0),
 (35, 2, 'PO02', '預付訂金',   '', '', 0, 0, 0),
 (35, 3, 'PO03', '訂金單',     '', '', 0, 0, 0),
 (35, 4, 'PO04', '訂單訂金',   '', '', 0, 0, 0),
 (35, 5, 'PO05', '訂單提貨',   '', '', 0, 0, 0),
 (35, 6, 'PO06', '客訂單提領', '', '', 0, 0, 0),
 (35, 7, 'PO07', '轉訂單',     '', '', 0, 0, 0);

-- Invoice menu items and tables: 載具輸入/統編輸入 Do_InputInvInfo, 發票重開 InvVoidSet,
-- 問卷網址 the questionnaire QR slip; tables 預開發票 genInvoiceTxnS, 補開發票 GenInvoiceNoTxn, 補帳;
-- 票券購買, where the DRADAVEX coupon sales are rung up (a member's bill void gives its coupons back).
INSERT INTO MENUTYPE (TypeNo, TypeName, Remark, Price1Cap, Price2Cap, Price3Cap) VALUES
 (312, '發票', '', '', '', '');
INSERT INTO MENUITEM (TypeNo, ItemNo, ItemCode, ItemName, ItemType, KPType, Price1, Price2, Price3) VALUES
 (312, 1, 'IV01', '載具輸入', '', '', 0, 0, 0),
 (312, 2, 'IV02', '統編輸入', '', '', 0, 0, 0),
 (312, 3, 'IV03', '發票重開', '', '', 0, 0, 0),
 (312, 4, 'IV04', '問卷網址', '', '', 0, 0, 0);
INSERT INTO TBLAREA (AreaNo, AreaName) VALUES (3, '發票');
INSERT INTO TBLINFO (AreaNo, TblNo, TblName, TblType, TblSeat, SeqCount) VALUES
 (3, 1, '預開發票', '', 0, 0),
 (3, 2, '補開發票', '', 0, 0),
 (3, 3, '補帳', '', 0, 0),
 (3, 4, '票券購買', '', 0, 0);

-- A set meal (S1) and its parts (ItemNo >= 900, Remark = the set): a fixed side and a drink picked
-- later (稍後...) among the parts of the same CtrlFlag; 組合套餐 makes the lines after a set its parts.
INSERT INTO MENUITEM (TypeNo, ItemNo, ItemCode, ItemName, ItemType, KPType, Price1, CtrlFlag, Remark) VALUES
 (1, 5,   'A005', '牛肉麵套餐', 'S1', 'A', 220, '',  ''),
 (1, 6,   '',     '組合套餐',   '',   '',  0,   '',  ''),
 (1, 901, 'A901', '小菜',       '',   'A', 0,   '',  '牛肉麵套餐'),
 (1, 902, 'A902', '稍後飲料',   '',   'B', 0,   'D', '牛肉麵套餐'),
 (1, 903, 'A903', '套餐紅茶',   '',   'B', 0,   'D', '牛肉麵套餐'),
 (1, 904, 'A904', '套餐綠茶',   '',   'B', 0,   'D', '牛肉麵套餐');

-- A weighed item: CtrlFlag WS reads the scale (fmAP03.getWeightScale); Price1 is the price
-- of a kilogram, the unit is taken from the name's last two characters (公斤).
INSERT INTO MENUITEM (TypeNo, ItemNo, ItemCode, ItemName, KPType, Price1, CtrlFlag) VALUES
 (1, 7, 'A007', '滷味每公斤', 'A', 300, 'WS');
-- The tiers these two don't offer: 0.01 (fmAP03's C_ITEMPRICEOFF), as in the menu above.
UPDATE MENUITEM SET Price2 = 0.01, Price3 = 0.01 WHERE ItemName IN ('牛肉麵套餐', '滷味每公斤');

-- Customer coupons and tickets, menu items cmdMenuItem_Click runs by name: HIQ票券抵扣 /
-- HIQ票券沖正 (DRADAVEX coupons through CTK; the coupon item is the type 988 row whose Remark starts
-- with the coupon's name and "/"), 總公司禮券核銷 / 取消票券 (DALDATO vouchers through APICTK).
INSERT INTO MENUTYPE (TypeNo, TypeName, Remark, Price1Cap, Price2Cap, Price3Cap) VALUES
 (118, '票券', '', '', '', '');
INSERT INTO MENUITEM (TypeNo, ItemNo, ItemCode, ItemName, ItemType, KPType, Price1, Price2, Price3) VALUES
 (118, 1, 'TQ01', 'HIQ票券抵扣',   '', '', 0, 0, 0),
 (118, 2, 'TQ02', 'HIQ票券沖正',   '', '', 0, 0, 0),
 (118, 3, 'TQ03', '總公司禮券核銷', '', '', 0, 0, 0),
 (118, 4, 'TQ04', '取消票券',       '', '', 0, 0, 0);
INSERT INTO MENUITEM (TypeNo, ItemNo, ItemCode, ItemName, ItemType, KPType, Price1, Remark) VALUES
 (988, 1, 'TQ81', 'HIQ折抵券100元', '', '', -100, 'HIQ折抵券100元/100');

-- The services that cmdPayItem_Click and cmdMenuItem_Click run by item name or CtrlFlag: more pay
-- items (TH points; 健康幣 (DRADAVEX coins); 墨攻 voucher sale and balance vouchers; OCBS stored value
-- and point coupons (TKAPID OCBS); 點數抵扣 on the stored-value machine (SVCTYPE); CtrlFlag TR (a
-- ticket, keeping the pressed item), QQ (quantity asked again), P+ (member points added), DI (the
-- discount dialog); 員工點 (CustApp LANRAREL: the user's password)), on the pay panel's next page.
INSERT INTO MENUITEM (TypeNo, ItemNo, ItemCode, ItemName, CtrlFlag, Price1) VALUES
 (901, 15, 'P015', 'TH點數抵扣',         '',     0),
 (901, 16, 'P016', '健康幣抵扣',         '',     0),
 (901, 17, 'P017', '健康幣沖正',         '',     0),
 (901, 18, 'P018', '墨攻禮券銷售',       '',     0),
 (901, 19, 'P019', '墨攻餘額券補登',     '',     0),
 (901, 20, 'P020', '墨攻餘額券補登[開]', '',     0),
 (901, 21, 'P021', 'OCBS儲值折抵',       '',     0),
 (901, 22, 'P022', 'OCBS儲值累點',       '',     0),
 (901, 23, 'P023', 'OCBS點數抵扣',       '',     -100),
 (901, 24, 'P024', '點數抵扣',           '',     0),
 (901, 25, 'P025', '合作票券',           'TR',   -100),
 (901, 26, 'P026', '折價券',             'QQ',   -50),
 (901, 27, 'P027', '會員集點',           'P+10', 0),
 (901, 28, 'P028', '折扣券',             'DI90', 0),
 (901, 29, 'P029', '員工點',             '',     -1);
-- Menu items of the coupons and vouchers: DRADAVEX coupon sale reversal, 墨攻TK tickets (ZALTEZA),
-- member number clear and card, several coupons redeemed at once (the type 988 row whose Remark
-- starts with the coupon's name), 墨攻 voucher voids, DALDATO voucher sales (APICTK), BHQ ticket
-- sale and use voids.
INSERT INTO MENUITEM (TypeNo, ItemNo, ItemCode, ItemName, ItemType, KPType, Price1, Price2, Price3) VALUES
 (118, 5,  'TQ05', '銷售票券沖正',               '', '', 0, 0, 0),
 (118, 6,  'TQ06', '墨攻TK票券核銷',             '', '', 0, 0, 0),
 (118, 7,  'TQ07', '取消墨攻TK票券核銷',         '', '', 0, 0, 0),
 (118, 8,  'TQ08', 'HIQ清除會員號碼',            '', '', 0, 0, 0),
 (118, 9,  'TQ09', 'HIQ我的會員卡',              '', '', 0, 0, 0),
 (118, 10, 'TQ10', 'HIQ厚道消費抵用券多張核銷',  '', '', 0, 0, 0),
 (118, 11, 'TQ11', '墨攻銷售取消',               '', '', 0, 0, 0),
 (118, 12, 'TQ12', '取消墨攻抵扣',               '', '', 0, 0, 0),
 (118, 13, 'TQ13', '取消墨攻餘額券補登',         '', '', 0, 0, 0),
 (118, 14, 'TQ14', '路易莎禮券銷售(單張)',       '', '', 0, 0, 0),
 (118, 15, 'TQ15', '青焰禮券銷售(單張)',         '', '', 0, 0, 0),
 (118, 16, 'TQ16', '取消銷售票券',               '', '', 0, 0, 0),
 (118, 17, 'TQ17', '取消使用票券',               '', '', 0, 0, 0);
INSERT INTO MENUITEM (TypeNo, ItemNo, ItemCode, ItemName, ItemType, KPType, Price1, Remark) VALUES
 (988, 2, 'TQ82', '厚道消費抵用券面額500元', '', '', -500, '厚道消費抵用券面額500元/500');
-- DRADAVEX coupon sales (CustApp DRADAVEX; the 墨攻 ones are also the change a checkout gives when
-- vouchers pay more than the bill): the Remark's part before "/" is the code the coupon service sells (the CTK stand-in's CTK.coupons names its coupon and face value).
-- The ten-coupon item is priced as one coupon: its sale adds a line of Price1 for each coupon.
INSERT INTO MENUTYPE (TypeNo, TypeName, Remark, Price1Cap, Price2Cap, Price3Cap) VALUES
 (119, '票券銷售', '', '', '', '');
INSERT INTO MENUITEM (TypeNo, ItemNo, ItemCode, ItemName, ItemType, KPType, Price1, Remark) VALUES
 (119, 1, 'TB01', '厚道消費抵用券(500面額)10張',   '', '', 500,  'HD500/厚道消費抵用券面額500元'),
 (119, 2, 'TB02', '褐藻生活館商品抵用券面額500元', '', '', 500,  'HZ500/褐藻生活館商品抵用券面額500元'),
 (119, 3, 'TB03', 'Hi-Q健康禮物券面額500元',       '', '', 500,  'HG500/Hi-Q健康禮物券面額500元'),
 (119, 4, 'TB04', '墨攻票券抵用券面額100元',       '', '', 100,  'MG100/墨攻票券抵用券面額100元'),
 (119, 5, 'TB05', '墨攻票券抵用券面額50元',        '', '', 50,   'MG50/墨攻票券抵用券面額50元'),
 (119, 6, 'TB06', '墨攻票券抵用券面額10元',        '', '', 10,   'MG10/墨攻票券抵用券面額10元'),
 (119, 7, 'TB07', '墨攻票券抵用券面額1元',         '', '', 1,    'MG1/墨攻票券抵用券面額1元');
-- TH點數抵扣: the share of each kitchen port's amount that points may pay, in percent (ProgCode; Remark
-- for a member number starting with 0); the stored-value card machine's folder and the CouponIDs
-- bmVIP sends it (the card amount's with 儲值抵扣 and 加值, the points' with 點數抵扣, 兌換 and 積點);
-- a TS / TU ticket item's line per ticket, its note the ticket that 取消銷售票券 / 取消使用票券 read.
UPDATE xxCODE SET ProgCode = '10', Remark = '10' WHERE CodeType = 'KPType';
INSERT INTO xxPARAM (ParamID, ParamValue, Remark) VALUES
 ('SVC_DIR', 'C:\SVC', 'folder of the stored-value card machine (SVCTYPE)'),
 ('SVC_CardAmtID', 'SVCAMT', 'stored-value machine CouponID of the card amount'),
 ('SVC_CouponID', 'SVCPT', 'stored-value machine CouponID of the points'),
 ('TKSingleCount', 'Y', 'a sold ticket a line'),
 ('TUSingleCount', 'Y', 'a used ticket a line');

INSERT INTO MENUNOTE (TypeNo, ListNo, ItemNote, Remark) VALUES
 (1,    1, '不要辣', ''),
 (1,    2, '加辣',   ''),
 (1,    3, '大碗',   '20'),
 (2,    1, '少冰',   ''),
 (2,    2, '去冰',   ''),
 (2,    3, '半糖',   ''),
 (1001, 1, '加蛋',   '牛肉麵'),
 (1001, 2, '不要蔥', '牛肉麵');

-- Bill discount and promotions: a double click on the discount types an amount off; the
-- promotion applies when xxPARAM CalcPromo = Y (two 牛肉麵 or more at 90%).
INSERT INTO xxPARAM (ParamID, ParamValue, Remark) VALUES
 ('InputDiscountFree', 'Y', 'Y: double click on the discount to type it');
INSERT INTO PROMOL2 (PromoName, PromoType, PDateB, PDateE, MatchItem, PriceCode, Remark) VALUES
 ('牛肉麵兩碗9折', '數量', '2000-01-01', '2099-12-31', '牛肉麵', '折扣', '2#90');

-- Delivery customer (fmTelCust_T2): the address pickers' towns and streets.
INSERT INTO xxCODE (CodeType, Code, Dscp, Remark) VALUES
 ('TGArea',   '1', '台北市', ''),
 ('TGStreet', '1', '中山路', '');
