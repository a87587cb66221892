-- BHQ: the head-office ticket database that fmAP03.VoucherVoids.vb / fmAP03.TicketVoidsAndPayType.vb reach through parameter
-- TKHost (DRIVER={PostgreSQL Unicode};DATABASE=BHQ). Same conventions as FITSPOS.sql.

SET client_encoding = 'UTF8';

-- ticket types: CodeType TKTYPE, Code = TKType, Dscp = the item name on the order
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

-- ticket batches (one row a chain store, batch and ticket type)
CREATE TABLE TK_H (
    RNo         serial PRIMARY KEY,
    CSNo        varchar(20) NOT NULL DEFAULT '',   -- chain store
    TKBatch     varchar(40) NOT NULL DEFAULT '',
    TKType      varchar(20) NOT NULL DEFAULT '',
    TKDscp      varchar(100) DEFAULT '',
    TKCount     integer DEFAULT 0,
    TKAmt       numeric(14,2) DEFAULT 0,
    Remark      varchar(400) DEFAULT '',
    FileDate    timestamp DEFAULT LOCALTIMESTAMP(0),
    UpdDate     timestamp
);

-- tickets: UStoreID '' = not redeemed yet; TKDateU the day of use
CREATE TABLE TK_I (
    RNo         serial PRIMARY KEY,
    CSNo        varchar(20) NOT NULL DEFAULT '',
    TKBatch     varchar(40) NOT NULL DEFAULT '',
    TKNo        varchar(40) NOT NULL DEFAULT '',
    TKType      varchar(20) DEFAULT '',
    TKPrice     numeric(14,2) DEFAULT 0,
    TKDateS     date,                              -- day of sale
    TKDateU     date,                              -- day of use
    UStoreID    varchar(20) DEFAULT '',
    CheckNo     varchar(40) DEFAULT '',
    DelMark     varchar(10) DEFAULT '',
    Remark      varchar(400) DEFAULT '',
    FileDate    timestamp DEFAULT LOCALTIMESTAMP(0),
    UpdDate     timestamp
);
CREATE INDEX tk_i_no ON TK_I (TKNo);

---------------------------------------------------------------- seed data
INSERT INTO xxCODE (CodeType, Code, Dscp) VALUES
 ('TKTYPE', 'H1', 'Hi-Q健康禮券'),
 ('TKTYPE', 'H2', 'Hi-Q厚道禮券'),
 ('TKTYPE', 'H3', 'Hi-Q禮券 餘額券');
INSERT INTO TK_H (CSNo, TKBatch, TKType, TKDscp, TKCount, TKAmt) VALUES
 ('01', 'B0001', 'H1', 'Hi-Q健康禮券', 3, 1500);
INSERT INTO TK_I (CSNo, TKBatch, TKNo, TKType, TKPrice, TKDateS) VALUES
 ('01', 'B0001', 'T000001', 'H1', 500, current_date),
 ('01', 'B0001', 'T000002', 'H1', 500, current_date),
 ('01', 'B0001', 'T000003', 'H1', 500, current_date);
