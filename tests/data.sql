delete from adcomp; delete from adbranch; delete from adyear; delete from aduser; delete from adsetup;
delete from ADMenu; delete from aduserauth; delete from icitemctrl; delete from icitems; delete from icloca;
delete from ictran; delete from ictranaccts; delete from glaccts; delete from glmast; delete from gltran;
delete from gltranlink; delete from oemast; delete from HRTran;
insert into adcomp values ('01', 'Test Traders', 'TEST TRADERS LTD');
insert into adbranch values (1, 'Main'), (2, 'North');
insert into adyear values ('2026', '2026-01-01', '2026-12-31', '');
insert into aduser values ('admin', 'A'), ('clerk', 'U');
insert into adsetup values (1, 'COMM99');
insert into ADMenu values ('IC', 'M1', 1, 'Purchase', 0, 0, 0, '', 'T', 'ICValuManual', 'PUR', 0),
 ('IC', 'M2', 1, 'Sales', 0, 0, 0, '', 'T', 'ICValuManual', 'SLS', 0);
insert into aduserauth values ('clerk', 'M2', 1, 0, 0, 0, 0, 0), ('clerk', 'M1', 0, 1, 1, 1, 1, 0);
insert into icitemctrl values ('C1', 'SALE01', 'PURC01', 'CONS01', 'COMM01');
insert into icitems values ('A100', 'Apple', 'C1', 0), ('B200', 'Banana', 'C1', 0), ('C300', 'Cherry', 'C1', 0), ('G500', 'Goods', 'C1', 0),
 ('0000', 'Cancelled', 'C1', 1);
insert into icloca values (1, 'L1', 'Main Store'), (2, 'L1', 'North Store');
insert into ictran (brancode, vochtype, vochno, vochdate, tranno, itemcode, locacode, qty, drcrsign, stcktran,
 costrate, costamnt, netamnt, amount, amtbcomm2, commamnt, pctrcode, pctrdesc, trantype, iscancel) values
 (1, 'PUR', 'P001', '2025-12-20', 1, 'A100', 'L1', 100, 1, 1, 10, 1000, 1000, 1000, 0, 0, 0, '', '', 0),
 (1, 'PUR', 'P002', '2026-02-01', 1, 'A100', 'L1', 20, 1, 1, 25, 500, 500, 500, 0, 0, 0, '', '', 0),
 (1, 'SLS', 'S001', '2026-03-01', 1, 'A100', 'L1', 45, -1, 1, 12.5, 562.5, 900, 900, 900, 9, 0, '', '', 0),
 (1, 'PUR', 'P009', '2026-03-05', 1, 'A100', 'L1', 7, 1, 1, 1, 7, 7, 7, 0, 0, 0, '', '', 1),
 (2, 'PUR', 'P003', '2026-02-15', 1, 'A100', 'L1', 10, 1, 1, 10, 100, 100, 100, 0, 0, 0, '', '', 0),
 (2, 'PUR', 'P006', '2026-04-02', 1, 'A050', 'L1', 1, 1, 1, 1, 1, 1, 1, 0, 0, 0, '', '', 0),
 (2, 'PUR', 'P004', '2026-04-01', 1, 'B200', 'L1', 5, 1, 1, 4, 20, 20, 20, 0, 0, 0, '', '', 0),
 (1, 'PUR', 'P005', '2026-05-01', 1, 'C300', 'L1', 1, 1, 1, 3, 3, 3, 3, 0, 0, 0, '', '', 0),
 (1, 'SRT', 'R001', '2026-03-10', 1, 'G500', 'L1', 2, 1, 1, 12.5, 25, 40, 40, 40, 1, 0, '', '', 0),
 (1, 'PRT', 'T001', '2026-03-11', 1, 'G500', 'L1', 1, -1, 1, 25, 25, 25, 25, 0, 0, 0, '', '', 0),
 (1, 'IMP', 'I001', '2026-03-12', 1, 'G500', 'L1', 3, 1, 1, 30, 90, 90, 90, 0, 0, 0, '', '', 0),
 (2, 'INT', 'N001', '2026-03-13', 1, 'G500', 'L1', 4, 1, 1, 10, 40, 40, 40, 0, 0, 0, '', '', 0),
 (1, 'INT', 'N001', '2026-03-13', 1, 'G500', 'L1', 4, -1, 1, 10, 40, 40, 40, 0, 0, 0, '', '', 0),
 (1, 'DSP', 'D001', '2026-03-14', 1, 'G500', 'L1', 1, -1, 1, 10, 10, 10, 10, 0, 0, 0, '', '', 0),
 (1, 'ADJ', 'J001', '2026-03-15', 1, 'G500', 'L1', 1, 1, 1, 10, 10, 10, 10, 0, 0, 0, '', '', 0),
 (1, 'RET', 'E001', '2026-03-16', 1, 'G500', 'L1', 1, 1, 0, 12, 12, 12, 12, 0, 0, 0, '', '', 0),
 (1, 'PUR', 'P''07', '2026-03-16', 1, 'G500', 'L1', 1, 1, 0, 7, 7, 7, 7, 0, 0, 0, '', '', 0);
insert into ictranaccts values (1, 'IMP', 'I001', '2026-03-12', 2, 'DUTY01', 15, 'ACCOUNTS', 0);
insert into glaccts values (1, 'CUST01', 'Customer One');
insert into glmast (brancode, vochtype, vochno, vochdate, corrcode, prtyname, refno, spercode, commcode2, commamnt2,
 cartcode, cartamnt, plumbcode, plumbchgs, cardcode, cardchgs, adjcode, adjamnt, tobrancode, fmbrancode, iscancel) values
 (1, 'SLS', 'S001', '2026-03-01', 'CUST01', 'Customer One', 'REF1', 'SPER01', 'COMM02', 5, 'CART01', 6, 'PLMB01', 7,
  'CARD01', 8, 'ADJ01', -2, 0, 0, 0),
 (1, 'SRT', 'R001', '2026-03-10', 'CUST01', 'Customer One', 'REF2', 'SPER01', 'COMM02', 1, 'CART01', 2, '', 0,
  '', 0, 'ADJ01', 3, 0, 0, 0),
 (1, 'PUR', 'P002', '2026-02-01', 'VEND01', 'Vendor One', 'REF3', '', '', 0, 'CART01', 4, '', 0, '', 0, '', 0, 0, 0, 0),
 (1, 'PRT', 'T001', '2026-03-11', 'VEND01', 'Vendor One', 'REF4', '', '', 0, '', 0, '', 0, '', 0, '', 0, 0, 0, 0),
 (1, 'IMP', 'I001', '2026-03-12', 'VEND02', 'Vendor Two', 'REF5', '', '', 0, '', 0, '', 0, '', 0, '', 0, 0, 0, 0),
 (1, 'INT', 'N001', '2026-03-13', 'TRF01', 'Transfer', 'REF6', '', '', 0, '', 0, '', 0, '', 0, '', 0, 2, 1, 0),
 (1, 'PUR', 'P''07', '2026-03-16', 'VEND01', 'Vendor One', 'REF7', '', '', 0, '', 0, '', 0, '', 0, '', 0, 0, 0, 0);
insert into oemast values (1, 'CRV', 'C001', '2026-03-02', 'CUST01', 'DOC1', 'CASH01', 100, 'BANK01', 50, 'CARD01', 0,
  'ONLN01', 25, 0),
 (1, 'CPV', 'V001', '2026-03-03', 'CUST01', 'DOC2', 'CASH01', 10, 'BANK01', 0, 'CARD01', 5, 'ONLN01', 0, 0);
insert into HRTran values (1, 'HRADV', 'H001', '2026-03-04', 'EMP01', 'CASH01', 300, 0, 0, 'Advance', 'Bank', 'CHQ1', 0),
 (1, 'HRLOAN', 'H002', '2026-03-04', 'EMP01', 'CASH01', 0, 400, 0, 'Loan', 'Bank', 'CHQ2', 0),
 (1, 'HRPRL', 'H003', '2026-03-31', 'EMP01', '', 0, 0, 800, 'Pay', '', '', 0),
 (1, 'HRPRL', 'H003', '2026-03-31', 'EMP02', '', 0, 0, 700, 'Pay', '', '', 0);
insert into gltranlink (brancode, vochtype, vochno, tranno, dracctcode, iscancel) values (1, 'PUR', 'P002', 9, 'OLD', 0);
