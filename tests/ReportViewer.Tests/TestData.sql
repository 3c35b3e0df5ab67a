-- Test database content: a sales table of its own, a menu, and the reports the test classes open.
IF EXISTS (SELECT name FROM sysobjects WHERE name = 'SALES') DROP TABLE SALES
GO
CREATE TABLE SALES (SALE_ID int NOT NULL, ITEM_CODE varchar(10) NOT NULL, ITEM_NAME varchar(50) NOT NULL,
    SALE_DATE datetime NOT NULL, QTY int NOT NULL, AMOUNT decimal(12,2) NOT NULL)
GO
INSERT INTO SALES VALUES (1, 'A1', 'Apple', '2025-12-20', 2, 100.00)
INSERT INTO SALES VALUES (2, 'B2', 'Banana', '2025-12-31', 1, 40.50)
INSERT INTO SALES VALUES (3, 'A1', 'Apple', '2026-01-05', 3, 150.00)
INSERT INTO SALES VALUES (4, 'C3', 'Cherry', '2026-01-20', 5, 75.25)
INSERT INTO SALES VALUES (5, 'B2', 'Banana', '2026-02-02', 4, 60.00)
GO
DELETE FROM rsm_menu_master
DELETE FROM med_report_base
DELETE FROM med_report_field
DELETE FROM med_report_field_filter
DELETE FROM Med_Related_Reports
DELETE FROM Med_Report_Authorize
DELETE FROM Med_Report_UserNote
DELETE FROM med_company
DELETE FROM RSM_CONFIG
GO
INSERT INTO med_company (mc_name) VALUES ('Test Company')
INSERT INTO RSM_CONFIG (RC_VALUE) VALUES ('USER')
INSERT INTO rsm_menu_master (rsm_menu_id, rsm_parent_id, rsm_menu_Caption, rsm_menu_code_name, rsm_menu_sep, rsm_menu_type, rsm_category, rsm_sequence)
    VALUES (1, 0, 'Sales', NULL, 0, 'M', 'M', 1)
INSERT INTO rsm_menu_master (rsm_menu_id, rsm_parent_id, rsm_menu_Caption, rsm_menu_code_name, rsm_menu_sep, rsm_menu_type, rsm_category, rsm_sequence)
    VALUES (101, 1, 'Sales Register', '101', 0, 'R', 'R', 1)
INSERT INTO rsm_menu_master (rsm_menu_id, rsm_parent_id, rsm_menu_Caption, rsm_menu_code_name, rsm_menu_sep, rsm_menu_type, rsm_category, rsm_sequence)
    VALUES (102, 1, '-', NULL, 1, 'R', 'R', 2)
INSERT INTO rsm_menu_master (rsm_menu_id, rsm_parent_id, rsm_menu_Caption, rsm_menu_code_name, rsm_menu_sep, rsm_menu_type, rsm_category, rsm_sequence)
    VALUES (103, 1, 'Item Summary', '103', 0, 'R', 'R', 3)
GO
INSERT INTO med_report_base (mrb_id, mrb_name, mrb_lookin, mrb_sql, mrb_where, mrb_date_filter, mrf_category_id, mrb_date_Replace, mrb_Asc_desc)
    VALUES (101, 'Sales Register', 1, 'FROM SALES S', 'S.QTY > 0', 'S.SALE_DATE', 0, 0, 0)
INSERT INTO med_report_base (mrb_id, mrb_name, mrb_lookin, mrb_sql, mrb_where, mrf_category_id, mrb_date_Replace, mrb_Asc_desc)
    VALUES (103, 'Item Summary', 1, 'FROM SALES S', '', 0, 0, 0)
GO
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_orderby, mrf_group, mrf_selected_field)
    VALUES (101, 'S.ITEM_NAME', 'Item', 'Item', 'T', 1, 20, 0, 1, 1)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_orderby, mrf_groupby, mrf_selected_field)
    VALUES (103, 'S.ITEM_NAME', 'Item', 'Item', 'T', 1, 20, 1, 1, 1)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_total, mrf_selected_field)
    VALUES (103, 'SUM(S.AMOUNT)', 'Amount', 'Amount', 'N', 2, 12, 1, 1)
GO
-- TextReportTests: report 1001 with a skip space, a quick date flag and a repeated default title.
INSERT INTO med_report_base (mrb_id, mrb_name, mrb_lookin, mrb_sql, mrb_where, mrf_category_id, mrb_date_Replace, mrb_Asc_desc, mrb_Skip_space)
    VALUES (1001, 'Sales Text', 1, 'FROM SALES S', '', 0, 0, 0, 2)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_selected_field)
    VALUES (1001, 'S.ITEM_NAME', 'Item', 'Name', 'T', 1, 20, 1)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_selected_field)
    VALUES (1001, 'S.AMOUNT', 'Amount', 'Name', 'N', 2, 12, 1)
INSERT INTO med_report_field_filter (mrff_report_id, mrff_column, mrff_today, mrff_yesterday, mrff_thisweek, mrff_lastweek, mrff_thismonth, mrff_lastmonth, mrff_thisyear)
    VALUES (1001, 'S.ITEM_NAME', 0, 0, 0, 0, 1, 0, 0)
-- Date range (reports 5xx): SALES by date; 502 also has a time filter, so "Only Date" can be used.
INSERT INTO med_report_base (mrb_id, mrb_name, mrb_lookin, mrb_sql, mrb_where, mrb_date_filter, Mrb_time_filter, mrf_category_id, mrb_date_Replace, mrb_Asc_desc)
    VALUES (501, 'Sales by Date', 0, 'FROM SALES S', '', 'S.SALE_DATE', 0, 0, 0, 0)
INSERT INTO med_report_base (mrb_id, mrb_name, mrb_lookin, mrb_sql, mrb_where, mrb_date_filter, Mrb_time_filter, mrf_category_id, mrb_date_Replace, mrb_Asc_desc)
    VALUES (502, 'Sales by Time', 0, 'FROM SALES S', '', 'S.SALE_DATE', 1, 0, 0, 0)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_orderby, mrf_selected_field)
    VALUES (501, 'S.SALE_ID', 'Sale', 'Sale', 'N', 1, 1, 1)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_orderby, mrf_selected_field)
    VALUES (502, 'S.SALE_ID', 'Sale', 'Sale', 'N', 1, 1, 1)
-- Report 1101: the sales rows as they are, for sort, find and window switching.
INSERT INTO med_report_base (mrb_id, mrb_name, mrb_lookin, mrb_sql, mrb_where, mrf_category_id, mrb_date_Replace, mrb_Asc_desc)
    VALUES (1101, 'Sales List', 1, 'FROM SALES S', '', 0, 0, 0)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_selected_field)
    VALUES (1101, 'S.ITEM_NAME', 'Item', 'Item', 'T', 1, 20, 1)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_selected_field)
    VALUES (1101, 'S.QTY', 'Qty', 'Qty', 'N', 2, 10, 1)
-- Related reports and notes (reports 7xx): three reports, 701 and 702 linked both ways.
INSERT INTO med_report_base (mrb_id, mrb_name, mrb_lookin, mrb_sql, mrb_where, mrf_category_id, mrb_date_Replace, mrb_Asc_desc)
    VALUES (701, 'Daily Sales', 1, 'FROM SALES S', '', 0, 0, 0)
INSERT INTO med_report_base (mrb_id, mrb_name, mrb_lookin, mrb_sql, mrb_where, mrf_category_id, mrb_date_Replace, mrb_Asc_desc)
    VALUES (702, 'Item Sales', 1, 'FROM SALES S', '', 0, 0, 0)
INSERT INTO med_report_base (mrb_id, mrb_name, mrb_lookin, mrb_sql, mrb_where, mrf_category_id, mrb_date_Replace, mrb_Asc_desc)
    VALUES (703, 'Sales Quantities', 1, 'FROM SALES S', '', 0, 0, 0)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_selected_field)
    VALUES (701, 'S.ITEM_NAME', 'Item', 'Item', 'T', 1, 20, 1)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_selected_field)
    VALUES (702, 'S.ITEM_NAME', 'Item', 'Item', 'T', 1, 20, 1)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_selected_field)
    VALUES (703, 'S.QTY', 'Qty', 'Qty', 'N', 1, 10, 1)
INSERT INTO Med_Related_Reports (Mrr_Report_id, Mrr_Related_Reportid) VALUES (701, 702)
INSERT INTO Med_Related_Reports (Mrr_Report_id, Mrr_Related_Reportid) VALUES (702, 701)
GO
-- Drill-down: Item Totals (901) links to Sales Lines (902) by item, and from Amount by item and date range.
INSERT INTO med_report_base (mrb_id, mrb_name, mrb_lookin, mrb_sql, mrb_where, mrb_date_filter, mrf_category_id, mrb_date_Replace, mrb_Asc_desc)
    VALUES (901, 'Item Totals', 1, 'FROM SALES S', '', 'S.SALE_DATE', 0, 0, 0)
INSERT INTO med_report_base (mrb_id, mrb_name, mrb_lookin, mrb_sql, mrb_where, mrf_category_id, mrb_date_Replace, mrb_Asc_desc, Mrb_Param_List, Mrb_Param_Condition)
    VALUES (902, 'Sales Lines', 1, 'FROM SALES S', '', 0, 0, 0, 'ITEM#ITEM,FROMDATE,TODATE',
    'S.ITEM_NAME = ''$ITEM''#S.ITEM_NAME = ''$ITEM'' AND S.SALE_DATE BETWEEN ''$FROMDATE'' AND ''$TODATE''')
GO
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_orderby, mrf_groupby, mrf_selected_field, mrf_link)
    VALUES (901, 'S.ITEM_NAME', 'Item', 'Item', 'T', 1, 20, 1, 1, 1, 'ReportId=902&Sales Lines&ITEM=$(S.ITEM_NAME)')
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_selected_field, mrf_link)
    VALUES (901, 'SUM(S.AMOUNT)', 'Amount', 'Amount', 'N', 2, 12, 1, 'ReportId=902&Sales Lines&ITEM=$(S.ITEM_NAME)&FROMDATE=$(FROMDATE)&TODATE=$(TODATE)')
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_orderby, mrf_selected_field)
    VALUES (902, 'S.SALE_ID', 'Sale', 'Sale', 'N', 1, 8, 1, 1)
GO
-- Report 801 (export and print preview tests): stock moves of today, grouped by store, value totalled.
IF EXISTS (SELECT name FROM sysobjects WHERE name = 'STOCK_MOVE') DROP TABLE STOCK_MOVE
GO
CREATE TABLE STOCK_MOVE (MOVE_NO int NOT NULL, STORE varchar(20) NOT NULL, MOVE_DATE datetime NOT NULL, QTY int NOT NULL, MOVE_VALUE decimal(12,2) NOT NULL)
GO
INSERT INTO STOCK_MOVE VALUES (1, 'North Store', CAST(getdate() AS date), 3, 120.50)
INSERT INTO STOCK_MOVE VALUES (2, 'South Store', CAST(getdate() AS date), 5, 80.00)
INSERT INTO STOCK_MOVE VALUES (3, 'North Store', CAST(getdate() AS date), 2, 40.25)
GO
INSERT INTO med_report_base (mrb_id, mrb_name, mrb_lookin, mrb_sql, mrb_where, mrb_date_filter, mrf_category_id, mrb_date_Replace, mrb_Asc_desc)
    VALUES (801, 'Stock Moves', 1, 'FROM STOCK_MOVE M', '', 'M.MOVE_DATE', 0, 0, 0)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_group, mrf_selected_field)
    VALUES (801, 'M.STORE', 'Store', 'Store', 'T', 1, 20, 1, 1)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_orderby, mrf_selected_field)
    VALUES (801, 'M.MOVE_NO', 'Move No', 'Move No', 'N', 2, 8, 1, 1)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_selected_field)
    VALUES (801, 'M.QTY', 'Qty', 'Qty', 'N', 3, 6, 1)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_total, mrf_numeric_field, mrf_selected_field)
    VALUES (801, 'M.MOVE_VALUE', 'Value', 'Value', 'N', 4, 12, 1, 2, 1)
-- Report 201 (report window tests): an order book of its own, with today's orders, one lookup
-- filter (party), one total (amount in thousands, also at the bottom), one group (party) and a
-- hidden field.
IF EXISTS (SELECT name FROM sysobjects WHERE name = 'ORDER_BOOK') DROP TABLE ORDER_BOOK
GO
IF EXISTS (SELECT name FROM sysobjects WHERE name = 'PARTY') DROP TABLE PARTY
GO
CREATE TABLE PARTY (PARTY_CODE varchar(10) NOT NULL, PARTY_NAME varchar(50) NOT NULL)
GO
CREATE TABLE ORDER_BOOK (ORDER_NO int NOT NULL, PARTY_CODE varchar(10) NOT NULL, PARTY_NAME varchar(50) NOT NULL,
    ORDER_DATE datetime NOT NULL, QTY int NOT NULL, AMOUNT decimal(12,2) NOT NULL)
GO
INSERT INTO PARTY VALUES ('P1', 'Asha Traders')
INSERT INTO PARTY VALUES ('P2', 'Bharat Stores')
INSERT INTO PARTY VALUES ('P3', 'Crown Mart')
INSERT INTO ORDER_BOOK VALUES (1, 'P1', 'Asha Traders', CAST(getdate() AS date), 10, 12500.00)
INSERT INTO ORDER_BOOK VALUES (2, 'P2', 'Bharat Stores', CAST(getdate() AS date), 4, 7250.00)
INSERT INTO ORDER_BOOK VALUES (3, 'P1', 'Asha Traders', CAST(getdate() AS date), 6, 30000.00)
INSERT INTO ORDER_BOOK VALUES (4, 'P3', 'Crown Mart', '2020-01-15', 2, 5000.00)
INSERT INTO ORDER_BOOK VALUES (5, 'P2', 'Bharat Stores', CAST(getdate() AS date), 0, 999.00)
GO
INSERT INTO med_report_base (mrb_id, mrb_name, mrb_lookin, mrb_sql, mrb_where, mrb_date_filter, mrf_category_id, mrb_date_Replace, mrb_Asc_desc)
    VALUES (201, 'Order Book', 1, 'FROM ORDER_BOOK O', 'O.QTY > 0', 'O.ORDER_DATE', 0, 0, 0)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_group, mrf_selected_field)
    VALUES (201, 'O.PARTY_NAME', 'Party', 'Party', 'T', 1, 20, 1, 1)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_orderby, mrf_selected_field)
    VALUES (201, 'O.ORDER_DATE', 'Order Date', 'Order Date', 'D', 2, 14, 1, 1)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_hide, mrf_selected_field)
    VALUES (201, 'O.ORDER_NO', 'Order No', 'Order No', 'N', 3, 8, 1, 1)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_selected_field)
    VALUES (201, 'O.QTY', 'Qty', 'Qty', 'N', 4, 6, 1)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_total, mrf_grouptotalall, mrf_numeric_field, mrf_num_deno, mrf_selected_field)
    VALUES (201, 'O.AMOUNT', 'Amount', 'Amount', 'N', 5, 16, 1, 1, 2, 1000, 1)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_filter, mrf_fldNames, mrf_KeyField, mrf_tabName, mrf_wherekeyfield, mrf_lov_fldName)
    VALUES (201, 'O.PARTY_CODE', 'Party Code', 'Party Code', 'T', 6, 1, 'PARTY_NAME', 'PARTY_CODE', 'PARTY', '', 'Party,Code,')
GO
-- Report 601 (report settings): a group, a date, totals, a denominated column, a field not shown and a lookup filter.
INSERT INTO med_report_base (mrb_id, mrb_name, mrb_lookin, mrb_sql, mrb_where, mrf_category_id, mrb_date_Replace, mrb_Asc_desc)
    VALUES (601, 'Sales Settings', 1, 'FROM SALES S', '', 0, 0, 0)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_group, mrf_selected_field)
    VALUES (601, 'S.ITEM_NAME', 'Item', 'Item', 'T', 1, 20, 1, 1)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_selected_field)
    VALUES (601, 'S.SALE_DATE', 'Sale Date', 'Sale Date', 'D', 2, 15, 1)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_selected_field)
    VALUES (601, 'S.QTY', 'Qty', 'Qty', 'N', 3, 10, 1)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_total, mrf_selected_field, mrf_numeric_field)
    VALUES (601, 'S.AMOUNT', 'Amount', 'Amount', 'N', 4, 12, 1, 1, 2)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_total, mrf_selected_field, mrf_num_deno)
    VALUES (601, 'S.AMOUNT*1000', 'Value', 'Value', 'N', 5, 12, 1, 1, 1000)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_selected_field)
    VALUES (601, 'S.SALE_ID', 'Sale No', 'Sale No', 'N', 6, 0)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_filter, mrf_fldNames, mrf_KeyField, mrf_tabName, mrf_wherekeyfield, mrf_lov_fldName)
    VALUES (601, 'S.ITEM_CODE', 'Item Code', 'Item Code', 'T', 7, 1, 'ITEM_NAME', 'ITEM_CODE', 'SALES', '', 'Item,Code,')
GO
-- Report 301 (report window tests): items of a type whose one category (Brand) the report build
-- adds as fields: a hidden code, the name (joined from med_category_dtl) and a lookup.
IF EXISTS (SELECT name FROM sysobjects WHERE name = 'ITEM_MASTER') DROP TABLE ITEM_MASTER
GO
IF EXISTS (SELECT name FROM sysobjects WHERE name = 'med_type_master') DROP TABLE med_type_master
GO
IF EXISTS (SELECT name FROM sysobjects WHERE name = 'med_category_hdr') DROP TABLE med_category_hdr
GO
IF EXISTS (SELECT name FROM sysobjects WHERE name = 'med_category_dtl') DROP TABLE med_category_dtl
GO
CREATE TABLE med_type_master (mtm_type_code int NOT NULL, mtm_type_name varchar(50) NOT NULL, mtm_type_active varchar(1) NOT NULL)
GO
CREATE TABLE med_category_hdr (mch_type_code int NOT NULL, mch_cat_sequence int NOT NULL, mch_cat_aname varchar(50) NOT NULL,
    mch_cat_display_name varchar(50) NOT NULL, mch_cat_enabled varchar(1) NOT NULL)
GO
CREATE TABLE med_category_dtl (mcd_type_code int NOT NULL, mcd_cat_aname varchar(50) NOT NULL, mcd_cat_code varchar(10) NOT NULL, mcd_cat_name varchar(50) NOT NULL)
GO
CREATE TABLE ITEM_MASTER (MIH_ITEM_CODE varchar(10) NOT NULL, MIH_NAME varchar(50) NOT NULL, MIH_MITEM_TYPE int NOT NULL, MIH_CATEGORY_1 varchar(10) NULL)
GO
INSERT INTO med_type_master VALUES (1, 'Grocery', 'Y')
INSERT INTO med_category_hdr VALUES (1, 1, 'MIH_CATEGORY_1', 'Brand', 'Y')
INSERT INTO med_category_dtl VALUES (1, 'MIH_CATEGORY_1', 'B1', 'Sunrise')
INSERT INTO med_category_dtl VALUES (1, 'MIH_CATEGORY_1', 'B2', 'Golden Farm')
INSERT INTO ITEM_MASTER VALUES ('I1', 'Rice', 1, 'B1')
INSERT INTO ITEM_MASTER VALUES ('I2', 'Flour', 1, 'B2')
INSERT INTO ITEM_MASTER VALUES ('I3', 'Sugar', 1, 'B1')
GO
INSERT INTO med_report_base (mrb_id, mrb_name, mrb_lookin, mrb_sql, mrb_where, mrf_category_id, mrb_date_Replace, mrb_Asc_desc)
    VALUES (301, 'Items by Brand', 1, 'FROM ITEM_MASTER', '', 1, 0, 0)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_selected_field)
    VALUES (301, 'MIH_NAME', 'Item', 'Item', 'T', 1, 20, 1)
GO
