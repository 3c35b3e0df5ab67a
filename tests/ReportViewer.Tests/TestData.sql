-- Test database content: a sales table of its own, a menu and two reports over it.
IF EXISTS (SELECT name FROM sysobjects WHERE name = 'SALES') DROP TABLE SALES
GO
IF EXISTS (SELECT name FROM sysobjects WHERE name = 'ITEMS') DROP TABLE ITEMS
GO
CREATE TABLE ITEMS (ITEM_CODE varchar(10) NOT NULL, ITEM_NAME varchar(50) NOT NULL)
GO
CREATE TABLE SALES (SALE_ID int NOT NULL, ITEM_CODE varchar(10) NOT NULL, ITEM_NAME varchar(50) NOT NULL,
    SALE_DATE datetime NOT NULL, QTY int NOT NULL, AMOUNT decimal(12,2) NOT NULL)
GO
INSERT INTO ITEMS VALUES ('A1', 'Apple')
INSERT INTO ITEMS VALUES ('B2', 'Banana')
INSERT INTO ITEMS VALUES ('C3', 'Cherry')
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
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_orderby, mrf_selected_field)
    VALUES (101, 'S.SALE_DATE', 'Sale Date', 'Sale Date', 'D', 2, 15, 1, 1)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_selected_field)
    VALUES (101, 'S.QTY', 'Qty', 'Qty', 'N', 3, 10, 1)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_total, mrf_selected_field, mrf_numeric_field)
    VALUES (101, 'S.AMOUNT', 'Amount', 'Amount', 'N', 4, 12, 1, 1, 2)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_filter, mrf_fldNames, mrf_KeyField, mrf_tabName, mrf_wherekeyfield, mrf_lov_fldName)
    VALUES (101, 'S.ITEM_CODE', 'Item Code', 'Item Code', 'T', 5, 1, 'ITEM_NAME', 'ITEM_CODE', 'ITEMS', '', 'Item,Code,')
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_orderby, mrf_groupby, mrf_selected_field)
    VALUES (103, 'S.ITEM_NAME', 'Item', 'Item', 'T', 1, 20, 1, 1, 1)
INSERT INTO med_report_field (mrf_report_id, mrf_column, mrf_title, mrf_title_default, mrf_type, mrf_position, mrf_width, mrf_total, mrf_selected_field)
    VALUES (103, 'SUM(S.AMOUNT)', 'Amount', 'Amount', 'N', 2, 12, 1, 1)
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
    VALUES (601, 'S.ITEM_CODE', 'Item Code', 'Item Code', 'T', 7, 1, 'ITEM_NAME', 'ITEM_CODE', 'ITEMS', '', 'Item,Code,')
GO
