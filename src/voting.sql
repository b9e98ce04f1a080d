create table voter_master (
  voter_id integer primary key autoincrement,
  voter_user_name text,
  voter_name text,
  voter_email_id text,
  voter_pin text
);
