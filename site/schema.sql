-- The database of the pages, made by ./start with sqlite3 when it is missing.
-- Jet's types as SQLite's: Counter/Long -> INTEGER, Text/Memo -> TEXT, Yes/No -> BOOLEAN, Date/Time -> DATETIME.
CREATE TABLE tbl_configs (id INTEGER PRIMARY KEY, chairmanid INTEGER DEFAULT 0, filemainheaderID INTEGER DEFAULT 0);
CREATE TABLE tbl_work_time (id INTEGER PRIMARY KEY, dayofweekid INTEGER, hourstart INTEGER DEFAULT 9, minutestart INTEGER DEFAULT 0, hourend INTEGER DEFAULT 18, minuteend INTEGER DEFAULT 0, isworkday BOOLEAN DEFAULT 1);
CREATE TABLE tbl_files (id INTEGER PRIMARY KEY, NameOfFile TEXT, Description TEXT, SizeOfFile INTEGER);
CREATE TABLE tbl_depts (id INTEGER PRIMARY KEY, deptname TEXT);
CREATE TABLE tbl_status (id INTEGER PRIMARY KEY, statusname TEXT);
CREATE TABLE tbl_locations (id INTEGER PRIMARY KEY, locationname TEXT);
CREATE TABLE tbl_employers (id INTEGER PRIMARY KEY, linemanagerid INTEGER DEFAULT 0, lname TEXT, fname TEXT, mname TEXT, statusid INTEGER, deptid INTEGER, locationid INTEGER, tabnumber TEXT, email TEXT, eposition TEXT, ephone TEXT, winlogin TEXT, photoid INTEGER DEFAULT 0);
CREATE TABLE tbl_mailgroups (id INTEGER PRIMARY KEY, mailgroupname TEXT, mailgroupdescription TEXT);
CREATE TABLE tbl_mg_empl (id INTEGER PRIMARY KEY, MailGroup_ID INTEGER, Empl_ID INTEGER, IsSubMailGroup BOOLEAN DEFAULT 0);
CREATE TABLE tbl_sendedspam (id INTEGER PRIMARY KEY, spamsubject TEXT, spambody TEXT, spamdate DATETIME DEFAULT (datetime('now','localtime')));
CREATE TABLE tbl_mg_spam (id INTEGER PRIMARY KEY, mailgroup_id INTEGER, spam_id INTEGER, issubmailgroup BOOLEAN DEFAULT 0);
CREATE TABLE tbl_files_spam (id INTEGER PRIMARY KEY, file_id INTEGER, spam_id INTEGER);
-- No page sets rmExpDir: a top-level item's submenu opens down under the bar, a deeper one to the right.
CREATE TABLE tbl_main_menu (id INTEGER PRIMARY KEY, parentid INTEGER DEFAULT 0, type TEXT, itemname TEXT, itemimage TEXT, itemurl TEXT, ordr INTEGER DEFAULT 0, isvisible BOOLEAN DEFAULT 1, isdisable BOOLEAN DEFAULT 0, isdeleted BOOLEAN DEFAULT 0, IsBgLine BOOLEAN DEFAULT 0, rmExpDir TEXT GENERATED ALWAYS AS (CASE parentid WHEN 0 THEN 'down' ELSE 'right' END));
CREATE TABLE tbl_news_groups (id INTEGER PRIMARY KEY, ordr INTEGER DEFAULT 0, groupname TEXT, groupdescription TEXT, datevisible DATETIME, isvisible BOOLEAN DEFAULT 1, isdeleted BOOLEAN DEFAULT 0);
CREATE TABLE tbl_news (id INTEGER PRIMARY KEY, groupid INTEGER, newstitle TEXT, newsbody TEXT, datevisible DATETIME, isvisible BOOLEAN DEFAULT 1, isdeleted BOOLEAN DEFAULT 0);
CREATE TABLE tbl_tickets_categories (id INTEGER PRIMARY KEY, parentid INTEGER DEFAULT 0, cname TEXT, cdescription TEXT, ndays INTEGER DEFAULT 0, nhours INTEGER DEFAULT 0, nminutes INTEGER DEFAULT 0, isvisible BOOLEAN DEFAULT 1, isdeleted BOOLEAN DEFAULT 0);
CREATE TABLE tbl_tickets_priorities (id INTEGER PRIMARY KEY, name TEXT, description TEXT, color TEXT, isdeleted BOOLEAN DEFAULT 0);
CREATE TABLE tbl_tickets (id INTEGER PRIMARY KEY, tcategory TEXT, tstatus TEXT, tproblem TEXT, tdatestart DATETIME DEFAULT (datetime('now','localtime')), tdatelastedit DATETIME, tdateclosed DATETIME, tdateredline DATETIME, tdateremind DATETIME, assignto TEXT, tperson TEXT, tuser TEXT, tlasteditperson TEXT, tprior INTEGER DEFAULT 0, isdeleted BOOLEAN DEFAULT 0);
CREATE TABLE tbl_ticketscomments (id INTEGER PRIMARY KEY, ticketid INTEGER, twhat TEXT, twhen DATETIME DEFAULT (datetime('now','localtime')), twho TEXT);
CREATE TABLE tbl_resourcesgroups (id INTEGER PRIMARY KEY, resourcegroupname TEXT, resourcegroupdescription TEXT, resourcegrouptimehourfrom INTEGER DEFAULT 9, resourcegrouptimeminutefrom INTEGER DEFAULT 0, resourcegrouptimehourto INTEGER DEFAULT 18, resourcegrouptimeminuteto INTEGER DEFAULT 0, isvisible BOOLEAN DEFAULT 1, isdeleted BOOLEAN DEFAULT 0);
CREATE TABLE tbl_resources (id INTEGER PRIMARY KEY, groupid INTEGER, resourcename TEXT, resourcedescription TEXT, resourcedatefrom DATETIME, resourcedateto DATETIME, isvisible BOOLEAN DEFAULT 1, isdeleted BOOLEAN DEFAULT 0);
CREATE TABLE tbl_resourcesbusy (id INTEGER PRIMARY KEY, resourceid INTEGER, resourcebusydate DATETIME, resourcebusyhourstart INTEGER, resourcebusyminutestart INTEGER, resourcebusyhourend INTEGER, resourcebusyminuteend INTEGER, resourcebusyname TEXT, resourcebusydescription TEXT, resourcebusyperson TEXT, isdeleted BOOLEAN DEFAULT 0);
CREATE TABLE tbl_eventsgroups (id INTEGER PRIMARY KEY, eventgroupname TEXT, eventgroupdescription TEXT, isvisible BOOLEAN DEFAULT 1, isdeleted BOOLEAN DEFAULT 0);
CREATE TABLE tbl_events (id INTEGER PRIMARY KEY, groupid INTEGER, eventname TEXT, eventdescription TEXT, numberofpersons INTEGER DEFAULT 0, eventdatefrom DATETIME, eventdateto DATETIME, isSunday BOOLEAN DEFAULT 0, isMonday BOOLEAN DEFAULT 0, isTuesday BOOLEAN DEFAULT 0, isWednesday BOOLEAN DEFAULT 0, isThursday BOOLEAN DEFAULT 0, isFriday BOOLEAN DEFAULT 0, isSaturday BOOLEAN DEFAULT 0, isvisible BOOLEAN DEFAULT 1, isdeleted BOOLEAN DEFAULT 0);
CREATE TABLE tbl_eventsintervals (id INTEGER PRIMARY KEY, eventid INTEGER, intervalhourstart INTEGER, intervalminutestart INTEGER, intervalhourend INTEGER, intervalminuteend INTEGER);
CREATE TABLE tbl_eventsbusy (id INTEGER PRIMARY KEY, eventid INTEGER, eventintervalid INTEGER, eventperson TEXT, eventbusydescription TEXT, eventbusydate DATETIME, isdeleted BOOLEAN DEFAULT 0);
-- The one settings row and the seven days of the working week, which no page creates.
INSERT INTO tbl_configs (id, chairmanid, filemainheaderID) VALUES (1, 0, 0);
INSERT INTO tbl_work_time (dayofweekid, isworkday) VALUES (0, 0), (1, 1), (2, 1), (3, 1), (4, 1), (5, 1), (6, 0);
