-- Switch: the HR / member database that bmDRADAVEX.vb reads (on SQL Server at a fixed address in
-- the original; here a PostgreSQL database reached through the setting SwitchConnectionString).
-- Column names as the code writes them, unquoted.

SET client_encoding = 'UTF8';

CREATE TABLE eHRMS_Dept_POS (
    DEPARTMENT_CODE  varchar(20) PRIMARY KEY,
    DEPARTMENT_CNAME varchar(100) DEFAULT ''
);

CREATE TABLE eHRMS_EMP_POS (
    EMPLOYEE_NO      varchar(20) PRIMARY KEY,
    EMPLOYEE_CNAME   varchar(100) DEFAULT '',
    DEPARTMENT_CODE  varchar(20) DEFAULT ''
);

CREATE TABLE Affiliated_CMY (
    VAT_Number  varchar(20) PRIMARY KEY,
    CMY_Name    varchar(100) DEFAULT ''
);

CREATE TABLE Member_Data (
    member_id   varchar(40) PRIMARY KEY,
    card_nbr    varchar(40) DEFAULT '',
    local_name  varchar(100) DEFAULT '',
    mobile      varchar(40) DEFAULT ''
);

---------------------------------------------------------------- seed data
INSERT INTO eHRMS_Dept_POS VALUES ('D01', '門市部');
INSERT INTO eHRMS_EMP_POS VALUES ('E0001', '王小明', 'D01');
INSERT INTO Affiliated_CMY VALUES ('12345675', '測試關係企業');
INSERT INTO Member_Data VALUES ('M0001', 'C0001', '測試會員', '0912345678');
