create table rsm_employee_master (rem_emp_id int primary key, rem_emp_userid varchar(50), rem_fullname varchar(100), rem_notify_enbsts varchar(10));
create table rsm_role_master (rrm_role_id int primary key, rrm_role_name varchar(50));
create table wns_chat_hdr (wch_session_id bigint primary key, wch_user_group_id bigint, wch_routing_key varchar(200));
create table wns_chat_dtl (wcd_id int identity(1,1) primary key, wcd_hdr_id bigint, wcd_message nvarchar(4000), wcd_in_out_sts varchar(10), wcd_user_id bigint);
create table med_shop_mast (msm_customerid varchar(50));
create table push_notify_list (pnl_id int primary key, pnl_title nvarchar(200), pnl_message nvarchar(4000), pnl_ts datetime, pnl_others nvarchar(4000), pnl_read_sts char(1));
create table push_notify_list_userwise (pnlu_pnl_id int, pnlu_userid int);
create table current_user_login_info (culi_user_id int, culi_counter_code varchar(20));
create table med_local_system (mls_ctr_code varchar(20));
