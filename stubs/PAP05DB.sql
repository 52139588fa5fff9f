-- PAP05DB for the SQL Server stand-in: the system information the tools read, and one office.
CREATE TABLE M_FwkSystemInfo (
    JimushoID VARCHAR(10) NOT NULL PRIMARY KEY,
    RemoteKbn VARCHAR(1) NOT NULL
);
INSERT INTO M_FwkSystemInfo (JimushoID, RemoteKbn) VALUES ('Jalnorex00', '1');
