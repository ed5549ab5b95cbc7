-- A small company for the example's start: two branches, one year, one user, a few items, and
-- a menu row that opens purchase vouchers (in this component, the valuation screen stands in).
delete from adcomp; delete from adbranch; delete from adyear; delete from aduser;
delete from ADMenu; delete from icitemctrl; delete from icitems; delete from icloca; delete from ictran;
insert into adcomp values ('01', 'Sample Traders', 'SAMPLE TRADERS LTD');
insert into adbranch values (1, 'Main'), (2, 'North');
insert into adyear values ('2026', '2026-01-01', '2026-12-31', '');
insert into aduser values ('admin', 'A');
insert into ADMenu values ('IC', 'M1', 1, 'Purchase', 0, 0, 0, '', 'T', 'ICValuManual', 'PUR', 0);
insert into icitemctrl values ('C1', 'SALE01', 'PURC01', 'CONS01', 'COMM01');
insert into icitems values ('A100', 'Apple', 'C1', 0), ('B200', 'Banana', 'C1', 0);
insert into icloca values (1, 'L1', 'Main Store'), (2, 'L1', 'North Store');
insert into ictran (brancode, vochtype, vochno, vochdate, tranno, itemcode, locacode, qty, drcrsign, stcktran, costrate, costamnt, netamnt, iscancel) values
 (1, 'PUR', 'P001', '2025-12-20', 1, 'A100', 'L1', 100, 1, 1, 10, 1000, 1000, 0),
 (1, 'PUR', 'P002', '2026-02-01', 1, 'A100', 'L1', 20, 1, 1, 25, 500, 500, 0),
 (1, 'SLS', 'S001', '2026-03-01', 1, 'A100', 'L1', 45, -1, 1, 12.5, 562.5, 900, 0),
 (2, 'PUR', 'P003', '2026-04-01', 1, 'B200', 'L1', 5, 1, 1, 4, 20, 20, 0);
