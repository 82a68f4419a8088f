-- The tables the login page and its classes use. SQL Server types; text columns that SQL Server
-- compares without case are declared COLLATE NOCASE for SQLite.
CREATE TABLE SystemSettings (
    BuildNo NVARCHAR(20) NOT NULL,
    PageTitle NVARCHAR(255) NOT NULL DEFAULT '',
    DialogTitle NVARCHAR(255) NOT NULL DEFAULT '',
    DialogLogoFileName NVARCHAR(255) NOT NULL DEFAULT '',
    BaseColor NVARCHAR(20) NOT NULL DEFAULT '#336699',
    ShowDomainsLoginScreens BIT NOT NULL DEFAULT 0,
    AuthenticateUsingOption NVARCHAR(2) NOT NULL DEFAULT '1',
    BruteForceAttempts INT NOT NULL DEFAULT 5,
    DisableFormsPasswordResets BIT NOT NULL DEFAULT 0,
    TrustedIPAddresses NVARCHAR(1000) NOT NULL DEFAULT '',
    DeniedIPAuthOption NVARCHAR(2) NOT NULL DEFAULT '0',
    MaintenanceMode BIT NOT NULL DEFAULT 0
);

CREATE TABLE ADDomains (
    ADDomainNetBIOS NVARCHAR(50) NOT NULL COLLATE NOCASE,
    ADDomainLDAP NVARCHAR(255) NOT NULL,
    FQDN NVARCHAR(255) NOT NULL,
    LDAP BIT NOT NULL DEFAULT 1,
    DefaultDomain BIT NOT NULL DEFAULT 0
);

CREATE TABLE Users (
    UserID NVARCHAR(255) NOT NULL COLLATE NOCASE,
    UserPrincipalName NVARCHAR(255) COLLATE NOCASE,
    LocalAccount BIT NOT NULL DEFAULT 0,
    PasswordSalt NVARCHAR(64),
    PasswordHash NVARCHAR(64),
    ResetPasswordFirstLogon BIT NOT NULL DEFAULT 0,
    FormsPassReset DATETIME,
    LastLoginDate DATETIME
);

CREATE TABLE Auditing (
    AuditDate DATETIME NOT NULL,
    Activity NVARCHAR(100) NOT NULL,
    Description NVARCHAR(1000) NOT NULL,
    UserID NVARCHAR(255),
    IPAddress NVARCHAR(50),
    ListID INT NOT NULL,
    RecordID INT NOT NULL
);
