CREATE TABLE IF NOT EXISTS YF_floor (ID INTEGER PRIMARY KEY, floorName TEXT, addDate DATETIME);
CREATE TABLE IF NOT EXISTS YF_room (ID INTEGER PRIMARY KEY, floorID INTEGER, roomName TEXT, roomArea DOUBLE, roomType TEXT, IsRent BIT DEFAULT 0, isArrears BIT DEFAULT 0, isOverdue BIT DEFAULT 0, addDate DATETIME);
CREATE TABLE IF NOT EXISTS YF_roomFree (ID INTEGER PRIMARY KEY, freeID INTEGER, roomID INTEGER, freeName TEXT, freePrice DOUBLE, freeUnit TEXT, freeMode TEXT, precision INTEGER, chargeCycle INTEGER, isUsing BIT DEFAULT 0);
CREATE TABLE IF NOT EXISTS YF_setFree (ID INTEGER PRIMARY KEY, freeName TEXT, freePrice DOUBLE, freeUnit TEXT, freeMode TEXT, precision INTEGER, chargeCycle INTEGER, isUsing BIT DEFAULT 0, IsOK BIT DEFAULT 0);
CREATE TABLE IF NOT EXISTS YF_rent (ID INTEGER PRIMARY KEY, roomID INTEGER, custName TEXT, Tell TEXT, IDNumber TEXT, rentState TEXT, yaNo INTEGER, fuNo INTEGER, InDate DATETIME, outDate DATETIME, addDate DATETIME);
CREATE TABLE IF NOT EXISTS YF_ChargeDetails (ID INTEGER PRIMARY KEY, Serial TEXT, roomID INTEGER, rentID INTEGER, freeType TEXT, freeName TEXT, price DOUBLE, shuliang DOUBLE, xiaoji DOUBLE, payment TEXT, ChargeType TEXT, opType TEXT, IsHouston BIT DEFAULT 0, addDate DATETIME, beizhu TEXT, Startdate DATETIME, Enddate DATETIME, State TEXT);
CREATE TABLE IF NOT EXISTS YF_yibiao (ID INTEGER PRIMARY KEY, roomID INTEGER, freeID INTEGER, rentID INTEGER, starDate DATETIME, endDate DATETIME, addDate DATETIME, dushu1 DOUBLE, dushu2 DOUBLE, yongliang DOUBLE, [select] BIT DEFAULT 0, DeleteRow TEXT);
CREATE TABLE IF NOT EXISTS YF_billSetting (ID INTEGER PRIMARY KEY, item TEXT, itemValue TEXT);
CREATE TABLE IF NOT EXISTS YF_Navigation (ID INTEGER PRIMARY KEY, Module TEXT, groupName TEXT, MName TEXT, Title TEXT, MICO TEXT, IsOpen BIT DEFAULT 0, isNotice BIT DEFAULT 0, grounpSort INTEGER);

INSERT INTO YF_setFree VALUES (1, '租金', 1000, '元/月', '固定计费', 2, 1, 1, 1);
INSERT INTO YF_setFree VALUES (2, '押金', 1000, '元', '押金', 2, 1, 1, 1);
INSERT INTO YF_setFree VALUES (3, '水费', 5, '元/吨', '用量计费', 2, 1, 1, 1);
INSERT INTO YF_setFree VALUES (4, '电费', 1, '元/度', '用量计费', 2, 1, 1, 1);

INSERT INTO YF_billSetting VALUES (1, 'PrinterName', '');
INSERT INTO YF_billSetting VALUES (2, 'PaperSize', '三等份');
INSERT INTO YF_billSetting VALUES (3, 'Width', '210');
INSERT INTO YF_billSetting VALUES (4, 'Height', '93');
INSERT INTO YF_billSetting VALUES (5, 'LeftMargin', '10');
INSERT INTO YF_billSetting VALUES (6, 'RightMargin', '10');
INSERT INTO YF_billSetting VALUES (7, 'TopMargin', '10');
INSERT INTO YF_billSetting VALUES (8, 'BottomMargin', '0');
INSERT INTO YF_billSetting VALUES (9, 'Landscape', 'False');
INSERT INTO YF_billSetting VALUES (10, 'opToprint', 'True');

INSERT INTO YF_Navigation VALUES (1, '基础设置', '基础资料', '分区管理', '分区管理', 'Refrence.ico', 1, 1, 1);
INSERT INTO YF_Navigation VALUES (2, '基础设置', '基础资料', '房间管理', '房间管理', 'Refrence.ico', 1, 1, 2);
INSERT INTO YF_Navigation VALUES (3, '基础设置', '基础资料', '费用设置', '费用设置', 'FromExcel32.ico', 1, 0, 3);
INSERT INTO YF_Navigation VALUES (4, '基础设置', '系统维护', '打印设置', '打印设置', 'FromExcel32.ico', 1, 0, 4);
INSERT INTO YF_Navigation VALUES (5, '基础设置', '系统维护', '数据库备份', '数据库备份', 'FromExcel32.ico', 1, 0, 5);
INSERT INTO YF_Navigation VALUES (6, '报表统计', '统计报表', '费用统计', '费用统计', 'ExcelReport32.ico', 1, 1, 6);
