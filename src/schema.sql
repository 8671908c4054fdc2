-- Tables for the year tag in App.config (26); postdate is text in sDtQuery's form.
create or replace table adsetup (postdate varchar(10));
create or replace table ictran26 (brancode int, vochtype varchar(10), vochno varchar(20), tranno int, itemcode varchar(20),
  qtydsp decimal(12,3), sinvtranno int, iscancel int);
create or replace table gltran26 (brancode int, vochtype varchar(10), vochno varchar(20), iscancel int);
create or replace table gltranlink26 like gltran26;
create or replace table glmast26 (brancode int, vochtype varchar(10), vochno varchar(20), sinvtype varchar(10),
  sinvno varchar(20), iscancel int, cancuser varchar(30), cancdttm varchar(16));
create or replace table dmmast26 (brancode int, vochtype varchar(10), vochno varchar(20), iscancel int, cancuser varchar(30),
  cancdttm varchar(16));
