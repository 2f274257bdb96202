-- The tests' data (loaded by ../test.sh into a fresh database). Dates are relative to now.
INSERT INTO hospital VALUES ('H1','Main Hospital','3'), ('H2','Branch Hospital','');
INSERT INTO hsettings VALUES (48, 'http://img.test');
INSERT INTO codelist (CL_TYPE, CL_CODE, CLC_DESC, CL_PARENT) VALUES
 ('SAL','S1','Mr.',NULL), ('SAL','S2','Mrs.',NULL), ('SAL','S3','Master',NULL),
 ('DOC','D1','JOHN SMITH','H1'), ('DOC','D2','JOHNNY WALKER','H1'), ('DOC','D4','PETER O''NEIL','H1'), ('DOC','D3','JOHN BRANCH','H2'),
 ('NST','N1','Ward A','H1'), ('NST','N2','Ward B','H1'), ('NST','N3','Ward X','H2'),
 ('USR','U1','Admin User',NULL), ('INS','I1','Star Insurance',NULL),
 ('SCH','SC1','Gold Scheme',NULL), ('SCH','SC2','Silver Scheme',NULL),
 ('REL','R1','Father',NULL), ('REL','R2','Grandfather',NULL), ('ADT','A1','Emergency',NULL), ('ADT','A2','Elective',NULL),
 ('IDP','ID1','Passport',NULL), ('IDP','ID2','Pass Book',NULL), ('PCD','P1','Taxi fare',NULL), ('PCD','P2','Tea',NULL),
 ('PRC','PC1','Surgery Minor',NULL), ('PRC','PC2','Surgery Major',NULL),
 ('DEL','DL1','Normal Delivery',NULL), ('DEL','DL2','Caesarean Delivery',NULL),
 ('DLT','DT1','Single Birth',NULL), ('DLT','DT2','Twin Birth',NULL), ('GRA','G1','Gravida 1',NULL), ('GRA','G2','Gravida 2',NULL),
 ('PAR','PA1','Para 1',NULL), ('PAR','PA2','Para 2',NULL), ('ADC','AC1','General Category',NULL), ('ADC','AC2','Private Category',NULL),
 ('ICC','IC1','Infectious diseases',NULL), ('ICC','IC2','Neoplasm diseases',NULL),
 ('ICD','A00','Cholera classical','IC1'), ('ICD','A01','Cholera eltor','IC1'), ('ICD','C00','Cholera lip neoplasm','IC2'),
 ('STA','ST1','Karnataka','IN'), ('STA','ST2','Kashmir','IN'), ('STA','ST3','Kansas','US'),
 ('CNT','CT1','Counter One','H1'), ('CNT','CT2','Counter Two','H1'), ('CNT','CT3','Branch Counter','H2');
INSERT INTO usernurse VALUES ('U1','N1'), ('U1','N2'), ('U1','N3'), ('U2','N1');
INSERT INTO patient VALUES
 ('P001','S1','RAVI KUMAR',0,4,10,'M','Indian','p1.jpg','9876500001','VI'),
 ('P002','S2','SITA DEVI',34,NULL,NULL,'F',NULL,NULL,'9876500002','VV'),
 ('P003','S3','ARUN NAIR',50,0,0,'T','Indian',NULL,'9876500003',NULL),
 ('P004','S1','OLD KUMAR',60,0,0,'M','Indian',NULL,'9876500004',NULL),
 ('P005','S1','BABU RAJ',40,0,0,'O',NULL,NULL,NULL,NULL);
INSERT INTO roomtype VALUES ('RT1','Deluxe Room','DLX','RC1','H1',1500), ('RT2','Deluxe Suite','DST','RC1','H1',2500),
 ('RT3','General Ward','GEN','RC2','H1',500), ('RT9','Deluxe Branch','DBR','RC1','H2',900);
INSERT INTO bed VALUES ('B1','A-101',1,'O','N','Y','N1','RT1'), ('B2','A-102',1,'O','Y','Y','N1','RT1'),
 ('B3','A-103',0,'A','N','Y','N1','RT1'), ('B4','A-104',0,'A','N','Y','N1','RT2'), ('B5','A-105',2,'M','N','Y','N1','RT3'),
 ('B6','A-106',0,'N','N','Y','N1','RT3'), ('B7','A-107',0,'B','N','Y','N1','RT1'), ('B8','A-108',0,'A','N','N','N1','RT1'),
 ('B9','X-901',0,'A','N','Y','N3','RT9'), ('B10','B-201',1,'O','N','Y','N2','RT3'), ('B11','A-109',0,'A','N','Y','N2','RT1'), ('B12','A-110',0,'A','N','Y','N1','RT1');
INSERT INTO bedhold VALUES ('B4','H');
INSERT INTO customer VALUES ('C1','ACME CORP','Y','H1'), ('C2','ACME TRADERS','N','H1'), ('C3','ACME BRANCH','N','H2'), ('C4','JONES & "SONS"','N','H1');
INSERT INTO ipadmiss VALUES
 ('IP1','P001',CURDATE() - INTERVAL 3 DAY + INTERVAL 10 HOUR,'D1','B1','U1','I1','SC1','C1','Y','Y','CV1',NULL,'CN',NULL,NULL,'H1'),
 ('IP2','P002',CURDATE() - INTERVAL 2 DAY + INTERVAL 15 HOUR,'D2','B2','U1',NULL,'SC2',NULL,'N','N',NULL,'TR2','VL',NULL,NULL,'H1'),
 ('IP3','P003',CURDATE() - INTERVAL 1 DAY,'D1','B5','U1',NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,'H1'),
 ('IP4','P004',CURDATE() - INTERVAL 20 DAY + INTERVAL 9 HOUR,'D1','B3','U1','I1',NULL,'C4',NULL,NULL,NULL,NULL,NULL,'R',NOW() - INTERVAL 10 DAY,'H1'),
 ('IP5','P005',CURDATE() - INTERVAL 5 DAY,'D9','B10','U1',NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NOW() - INTERVAL 30 HOUR,'H1');
INSERT INTO rmall VALUES ('IP1','B1','P',NULL), ('IP2','B2','P',NULL), ('IP2','B2','B',NULL), ('IP3','B5','P',NULL),
 ('IP3','B5','B',NULL), ('IP4','B3','P',NOW() - INTERVAL 10 DAY), ('IP5','B10','P',NULL), ('IP5','B10','B',NULL);
INSERT INTO surgeryreq VALUES ('IP1');
INSERT INTO rounds VALUES ('IP1',CURDATE() + INTERVAL 1 HOUR), ('IP1',CURDATE() + INTERVAL 2 HOUR), ('IP2',CURDATE() - INTERVAL 1 DAY);
INSERT INTO roombooking VALUES (1,'RT1','P001','D1',CURDATE() - INTERVAL 1 DAY,CURDATE() + INTERVAL 9 HOUR,'F'),
 (2,'RT2','P002','D2',CURDATE(),CURDATE() + INTERVAL 10 HOUR,'A'), (3,'RT3','P003','D1',CURDATE(),CURDATE() - INTERVAL 10 DAY,'C'),
 (4,'RT3','P009','D9',CURDATE(),CURDATE() + INTERVAL 11 HOUR,'C');
INSERT INTO currency VALUES ('USD','US DOLLAR',83.1,'$'), ('AUD','AUSTRALIAN DOLLAR',55.2,'A$'), ('EUR','EURO',90,'E');
INSERT INTO ippackage VALUES ('PK1','Knee Surgery Package',50000,3), ('PK2','Knee Scope Package',30000,2);
INSERT INTO packagerate VALUES ('PK1',NULL,'RT1',NULL,45000);
INSERT INTO admreason VALUES ('RS1','Fever observation',2), ('RS2','Fever and cough',3), ('RS3','Fracture',5), ('RS4','Mother''s request',1);
INSERT INTO enctype VALUES ('E1','Admission Start','S','N'), ('E2','Admission Start Emergency','S','Y'),
 ('E3','Admission Stay','S','N'), ('E4','Admission End','E','N');
