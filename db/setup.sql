-- Setup database (TPPSETUP, TPGSETUP, TVRSETUP, TSGSETUP, TPVSETUP): the company list.
CREATE TABLE tblCompany (
    CompanyID INT NOT NULL PRIMARY KEY,
    CompanyCode NVARCHAR(20) NOT NULL,
    CompanyName NVARCHAR(100) NOT NULL
);
