/* Stand-in for the reporting application's own database: _WEBLINK.FDB with its USERS table,
   whose e-mail addresses the service mails reports to. */
CREATE DATABASE 'localhost:C:\DorroTo\WebLink\System.3\_WEBLINK.FDB' USER 'SYSDBA' PASSWORD 'masterkey';

CREATE TABLE USERS (
    USER_ID INTEGER NOT NULL PRIMARY KEY,
    USER_EMAIL VARCHAR(255)
);

COMMIT;
