-- Theme items that ThemeManager.SetupCSS reads: per application and page, each item's name (the
-- key) and the location of its css file.
CREATE TABLE Theme_CSS_Items (
    AppName  nvarchar(50)  NOT NULL,
    PageName nvarchar(50)  NOT NULL,
    ItemName nvarchar(50)  NOT NULL,
    CSSFile  nvarchar(255) NOT NULL
)
GO

-- The items of one application's page: name, then css file location.
CREATE PROCEDURE sproc_Theme_Get_CSS_Items @AppName nvarchar(50), @PageName nvarchar(50)
AS
SELECT ItemName, CSSFile FROM Theme_CSS_Items WHERE AppName = @AppName AND PageName = @PageName
GO
