-- FITSCRM: the member (VIP) database that bmFitsCRM reaches through parameter VIPHost
-- (DRIVER={PostgreSQL Unicode};DATABASE=FITSCRM). Same conventions as FITSPOS.sql: unquoted
-- identifiers, text defaults '', amounts default 0, business dates as date.
-- Cust, ORDERI, OCHECK and INVOICE have the layout of the FITSPOS tables of the same name
-- ("FITSCRM對應前端的FITSPOS"); ORDERI holds the member's sales lines (VIP_ORDERI: CheckNo, CustNo).

SET client_encoding = 'UTF8';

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

-- stored value / deposits of a member: paytype 已開發票 = balance A, 贈送 = DO, others = B
CREATE TABLE DWNPAY (
    RNo         serial PRIMARY KEY,
    CustNo      varchar(40) NOT NULL DEFAULT '',
    PayType     varchar(40) DEFAULT '',
    Amt         numeric(14,2) DEFAULT 0,
    CheckNo     varchar(40) DEFAULT '',
    InvNo       varchar(20) DEFAULT '',
    OPDate      date,
    UserID      varchar(20) DEFAULT '',
    UpdUserID   varchar(20) DEFAULT '',
    Remark      varchar(400) DEFAULT '',
    FileDate    timestamp DEFAULT LOCALTIMESTAMP(0),
    UpdDate     timestamp
);
CREATE INDEX dwnpay_cust ON DWNPAY (CustNo);

-- one row a member, table and business date (bmFitsCRM.DoUploadCRM_Data)
CREATE TABLE RCHECK (
    RNo         serial PRIMARY KEY,
    CustNo      varchar(40) NOT NULL DEFAULT '',
    TblName     varchar(40) DEFAULT '',
    OPDate      date,
    CheckNo     varchar(40) DEFAULT '',
    BillTime    varchar(20) DEFAULT '',
    CheckAmt    numeric(14,2) DEFAULT 0,
    CustTotal   integer DEFAULT 0,
    StoreID     varchar(20) DEFAULT '',
    UserID      varchar(20) DEFAULT '',
    FileDate    timestamp DEFAULT LOCALTIMESTAMP(0)
);

-- payments of a member's checks (bmFitsCRM.WritePayment)
CREATE TABLE PAYMENT (
    RNo         serial PRIMARY KEY,
    CustNo      varchar(40) NOT NULL DEFAULT '',
    PayType     varchar(40) DEFAULT '',
    PayAmt      numeric(14,2) DEFAULT 0,
    CheckNo     varchar(40) DEFAULT '',
    UserID      varchar(20) DEFAULT '',
    Remark      varchar(400) DEFAULT '',
    FileDate    timestamp DEFAULT LOCALTIMESTAMP(0)
);

---------------------------------------------------------------- seed data
-- one member with a stored-value balance of 1000 (balance B) and 200 given (DO)
INSERT INTO CUST (CustNo, CustName, Tel, Tel1, Mobile, IsuDate, GoodThru) VALUES
 ('V0001', '測試會員', '0223456789', '0223456789', '0912345678', current_date, current_date + 365);
INSERT INTO DWNPAY (CustNo, PayType, Amt, OPDate, UserID, Remark) VALUES
 ('V0001', '儲值', 1000, current_date, 'ADMIN', '儲值'),
 ('V0001', '贈送', 200,  current_date, 'ADMIN', '贈送');
