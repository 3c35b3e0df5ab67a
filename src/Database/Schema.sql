-- The report viewer's own tables: menus, report definitions, their fields, saved filters, related reports,
-- notes, footers, and the settings it reads. Load it into a new database (for the stand-in:
-- stubs/SqlServer/sqlserver.sh load <database> src/Database/Schema.sql). The tables the reports select
-- from are the user's own and are not part of it.

-- Menus: rsm_parent_id 0 is the top level; rsm_menu_type 'M' opens a submenu; rsm_menu_sep 1 draws a
-- separator; rsm_category 'R' is a report item whose rsm_menu_code_name holds the report's mrb_id.
CREATE TABLE rsm_menu_master (
    rsm_menu_id int NOT NULL PRIMARY KEY,
    rsm_parent_id int NOT NULL DEFAULT 0,
    rsm_menu_Caption varchar(100) NOT NULL DEFAULT '',
    rsm_menu_code_name varchar(50) NULL,
    rsm_menu_sep int NOT NULL DEFAULT 0,
    rsm_menu_type varchar(1) NOT NULL DEFAULT '',
    rsm_category varchar(1) NULL,
    rsm_sequence int NOT NULL DEFAULT 0,
    rsm_screen_enabled int NOT NULL DEFAULT 1
)
GO

-- A report: its query parts (mrb_sql is the FROM clause with the word FROM, mrb_where a condition without
-- WHERE, Mrb_Having a condition without HAVING), its date column, and its screen and print settings.
CREATE TABLE med_report_base (
    mrb_id int NOT NULL PRIMARY KEY,
    mrb_name varchar(200) NULL,
    mrb_lookin int NOT NULL DEFAULT 0,
    Mrb_Hide_Sno int NULL,
    mrb_date_filter varchar(200) NULL,
    Mrb_time_filter int NULL,
    Mrb_Report_FullScreenRpt int NULL,
    mrb_date_Replace int NULL,
    Mrb_gridline int NULL,
    Mrb_gridlinefix int NULL,
    mrf_category_id int NULL,
    mrb_date_ason int NULL,
    Mrb_numeric_enable int NULL,
    mrb_Asc_desc int NULL,
    mrb_Prnt_GrdWdth int NULL,
    mrb_form_color varchar(20) NULL,
    mrb_gridfore_color varchar(20) NULL,
    mrb_gridback_color varchar(20) NULL,
    mrb_gridFixfore_color varchar(20) NULL,
    mrb_gridFixback_color varchar(20) NULL,
    mrb_gridselfore_color varchar(20) NULL,
    mrb_gridselback_color varchar(20) NULL,
    mrb_alternate1_color varchar(20) NULL,
    mrb_alternate2_color varchar(20) NULL,
    Mrb_GridColor varchar(20) NULL,
    Mrb_GrpHead_Color varchar(20) NULL,
    Mrb_GrpTotal_Color varchar(20) NULL,
    Mrb_GrpHeadSelBack_Color varchar(20) NULL,
    Mrb_GrpTotalSelBack_Color varchar(20) NULL,
    Mrb_DateIn_All int NULL,
    Mrb_Prnt_bold int NULL,
    Mrb_CNamein_All int NULL,
    Mrb_CAddin_All int NULL,
    Mrb_Column_Sort int NULL,
    Mrb_Prnt_Uname int NULL,
    Mrb_Print_Mode int NULL,
    Mrb_Prnt_Empty int NULL,
    mrb_freeze_column int NULL,
    Mrb_Left_Skip int NULL,
    Mrb_Prnt_Land int NULL,
    Mrb_Paper_Type int NULL,
    Mrb_Prnt_Side int NULL,
    Mrb_Prnt_Wrap int NULL,
    Mrb_Prnt_Sno int NULL,
    Mrb_Printer_Type int NULL,
    Mrb_Prnt_Cond int NULL,
    Mrb_Prnt_TitleHide int NULL,
    Mrb_Show_Dash int NULL,
    mrb_sql varchar(8000) NULL,
    mrb_where varchar(8000) NULL,
    Mrb_Having varchar(8000) NULL,
    mrb_Skip_space int NULL,
    mrb_catfldname varchar(100) NULL,
    mrb_category_code varchar(200) NULL,
    mrb_procedure varchar(8000) NULL,
    mrb_retviewname varchar(500) NULL,
    mrb_fixedcol varchar(200) NULL,
    Mrb_Del_Field int NULL,
    Mrb_Sql_From varchar(8000) NULL,
    Mrb_Param_List varchar(1000) NULL,
    Mrb_Param_Condition varchar(8000) NULL
)
GO

-- A report's fields: mrf_column is a SQL expression, mrf_title the field's key within the report and
-- mrf_title_default its caption; mrf_type is 'N', 'D', 'T' or 'M'.
CREATE TABLE med_report_field (
    mrf_report_id int NOT NULL,
    mrf_column varchar(4000) NULL,
    mrf_title varchar(200) NULL,
    mrf_title_default varchar(200) NULL,
    mrf_type varchar(1) NULL,
    mrf_position int NULL,
    mrf_width int NOT NULL DEFAULT 15,
    mrf_orderby int NOT NULL DEFAULT 0,
    mrf_groupby int NOT NULL DEFAULT 0,
    mrf_group bit NOT NULL DEFAULT 0,
    mrf_total bit NOT NULL DEFAULT 0,
    mrf_count bit NOT NULL DEFAULT 0,
    mrf_average int NOT NULL DEFAULT 0,
    mrf_grouptotalall bit NOT NULL DEFAULT 0,
    mrf_hide bit NOT NULL DEFAULT 0,
    mrf_num_deno int NULL,
    mrf_numeric_field int NULL,
    mrf_date_format varchar(50) NULL,
    mrf_link varchar(1000) NULL,
    mrf_cont_perc int NOT NULL DEFAULT 0,
    mrf_selected_field bit NOT NULL DEFAULT 0,
    mrf_column_removed int NOT NULL DEFAULT 0,
    mrf_filter bit NOT NULL DEFAULT 0,
    mrf_formula bit NOT NULL DEFAULT 0,
    mrf_print_hide int NULL,
    mrf_grptot_not int NULL,
    mrf_load_currentlov int NULL,
    mrf_fldNames varchar(1000) NULL,
    mrf_tabName varchar(1000) NULL,
    mrf_KeyField varchar(200) NULL,
    mrf_wherekeyfield varchar(1000) NULL,
    mrf_tblName_desc varchar(200) NULL,
    mrf_lov_fldName varchar(500) NULL,
    Mrf_LovRel_KeyField varchar(200) NULL,
    mrf_todelete int NULL,
    mrf_cat_axis int NULL,
    mrf_form_name varchar(100) NULL,
    mrf_form_control varchar(100) NULL,
    Mrf_Formula_cond varchar(1000) NULL,
    Mrf_Formula_Set int NULL,
    Mrf_Procedure_arg int NULL,
    Mrf_edit_dt datetime NULL,
    Mrf_Grouptot_Disp int NULL,
    mrf_hide_allow bit NOT NULL DEFAULT 0,
    mrf_group_allow bit NOT NULL DEFAULT 0,
    mrf_total_allow bit NOT NULL DEFAULT 0,
    mrf_grptotal_allow bit NOT NULL DEFAULT 0,
    mrf_count_allow bit NOT NULL DEFAULT 0,
    TS datetime NULL
)
GO

-- Saved filters of a report (the date range among them: mrff_custom = 1 or mrff_time = 1).
CREATE TABLE med_report_field_filter (
    TSID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    mrff_report_id int NOT NULL,
    mrff_column varchar(1000) NULL,
    mrff_value varchar(4000) NULL,
    mrff_operator varchar(20) NULL,
    mrff_and int NULL,
    mrff_or int NULL,
    mrff_not int NULL,
    mrff_today int NULL,
    mrff_yesterday int NULL,
    mrff_thisweek int NULL,
    mrff_lastweek int NULL,
    mrff_thismonth int NULL,
    mrff_lastmonth int NULL,
    mrff_thisyear int NULL,
    mrff_custom int NULL,
    mrff_time int NULL
)
GO

CREATE TABLE Med_Related_Reports (
    Mrr_Report_id int NOT NULL,
    Mrr_Related_Reportid int NOT NULL,
    TS datetime NULL
)
GO

CREATE TABLE Med_Report_Authorize (
    MRA_Report_id int NOT NULL,
    MRA_Authorize_id int NOT NULL,
    MRA_Authorize_Desc varchar(4000) NULL,
    MRA_Authorize_Date datetime NULL,
    MRA_Authorize_Type varchar(20) NULL,
    TS datetime NULL
)
GO

CREATE TABLE Med_Report_UserNote (
    Mru_Report_id int NOT NULL,
    Mru_UserNote_id int NOT NULL,
    Mru_UserNote_Desc varchar(4000) NULL,
    Mru_UserNote_Type varchar(20) NULL,
    Mru_UserNote_Date datetime NULL,
    TS datetime NULL
)
GO

CREATE TABLE med_report_footer (
    mrf_report_id int NOT NULL,
    mrf_footer_id int NOT NULL
)
GO

-- Columns of a report's category view (frmSample.CategoryView.vb); a report with rows here is built from that view.
CREATE TABLE Med_Report_Field_View (
    MRFV_Report_Id int NOT NULL,
    MRFV_Orderby int NULL,
    MRFV_Title varchar(200) NULL,
    MRFV_Column varchar(1000) NULL
)
GO

-- Company names shown in report titles.
CREATE TABLE med_company (
    mc_name varchar(200) NOT NULL
)
GO

-- RC_VALUE 'USER': report security by user; otherwise by the employee's role.
CREATE TABLE RSM_CONFIG (
    RC_VALUE varchar(50) NULL
)
GO

CREATE TABLE RSM_EMPLOYEE_MASTER (
    REM_EMP_ID int NOT NULL PRIMARY KEY,
    REM_ROLE_ID int NULL
)
GO
