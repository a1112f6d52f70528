-- The usage report's table (PostgreSQL), one row per licence and report event, as
-- UsageReportWriter inserts it. The report time is written as text (invariant culture, UTC).
CREATE TABLE IF NOT EXISTS Usages (
    DateTime      varchar(32),
    SerialNumber  varchar(64),
    MachineName   varchar(255),
    IPAddress     varchar(64),
    LicenseId     integer,
    LicenseName   varchar(255),
    Usage         bigint,
    CurrentVolume bigint,
    Event         varchar(64),
    LogInterval   bigint,
    CheckSum      bigint
);
