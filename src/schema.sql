-- The tables and columns that this component reads and writes, without a year suffix.
-- Plain types that SQL Server and the stand-in in stubs/sqlserver both take.
create table adcomp (compcode varchar(10), compname varchar(100), compnameprint varchar(100));
create table adbranch (brancode int, brandesc varchar(100));
create table adyear (yearid varchar(10), datefm date, dateto date, yeartag varchar(10));
create table aduser (userid varchar(20), usertype varchar(1));
create table adsetup (brancode int, commcode varchar(20));
create table ADMenu (moduleid varchar(10), menuid varchar(20), menulevel int, menudesc varchar(100),
  iconno int, submenu int, notshow int, dllname varchar(50), formtype varchar(1), formname varchar(50),
  formpara varchar(50), iscancel int);
create table aduserauth (userid varchar(20), menuid varchar(20), alowview int, alowadd int, alowedt int,
  alowdel int, alowprnt int, alowchck int);
create table icitemctrl (ctrlcode varchar(20), salecode varchar(20), purccode varchar(20),
  conscode varchar(20), commcode varchar(20));
create table icitems (itemcode varchar(20), itemdesc varchar(100), ctrlcode varchar(20), iscancel int);
create table icloca (brancode int, locacode varchar(10), locadesc varchar(100));
create table ictran (brancode int, vochtype varchar(10), vochno varchar(20), vochdate date, tranno int,
  itemcode varchar(20), locacode varchar(10), qty numeric(18,4), drcrsign int, stcktran int,
  costrate numeric(18,4), costamnt numeric(18,4), calccost int, netamnt numeric(18,4),
  amount numeric(18,4), amtbcomm2 numeric(18,4), commamnt numeric(18,4), pctrcode int,
  pctrdesc varchar(100), trantype varchar(20), iscancel int);
create table ictranaccts (brancode int, vochtype varchar(10), vochno varchar(20), vochdate date, tranno int,
  acctcode varchar(20), amount numeric(18,4), trantype varchar(20), iscancel int);
create table glaccts (brancode int, acctcode varchar(20), acctdesc varchar(100));
create table glmast (brancode int, vochtype varchar(10), vochno varchar(20), vochdate date,
  corrcode varchar(20), prtyname varchar(100), refno varchar(50), spercode varchar(20),
  commcode2 varchar(20), commamnt2 numeric(18,4), cartcode varchar(20), cartamnt numeric(18,4),
  plumbcode varchar(20), plumbchgs numeric(18,4), cardcode varchar(20), cardchgs numeric(18,4),
  adjcode varchar(20), adjamnt numeric(18,4), tobrancode int, fmbrancode int, iscancel int);
create table gltran (brancode int, vochtype varchar(10), vochno varchar(20), iscancel int);
create table gltranlink (brancode int, vochtype varchar(10), vochno varchar(20), vochdate date, tranno int,
  dracctcode varchar(20), cracctcode varchar(20), dramount numeric(18,4), cramount numeric(18,4),
  drremarks varchar(200), crremarks varchar(200), drremarksm varchar(200), crremarksm varchar(200),
  refno varchar(50), ictranno int, itemcode varchar(20), itemdesc varchar(100), qty numeric(18,4),
  pctrcode int, pctrdesc varchar(100), trantype varchar(20), iscancel int);
create table oemast (brancode int, doctype varchar(10), docno varchar(20), docdate date,
  corrcode varchar(20), refdocno varchar(50), cashcode varchar(20), collcash numeric(18,4),
  cheqcode varchar(20), collcheq numeric(18,4), cardcd varchar(20), collcard numeric(18,4),
  onlinecode varchar(20), collonline numeric(18,4), iscancel int);
create table HRTran (brancode int, vochtype varchar(10), vochno varchar(20), vochdate date,
  empcode varchar(20), corrcode varchar(20), advamnt numeric(18,4), loanamnt numeric(18,4),
  netpay numeric(18,4), remarks varchar(200), bremarks varchar(200), cheqno varchar(50), iscancel int);
