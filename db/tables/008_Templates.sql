-- 008 Renmenex.ContentUpdate.Templates: the PDF templates (PDFTemplate): the page that renders the document, where and
-- under which file name it is saved, the page borders, and where the template is offered (order overview, a contact's
-- orders); Hidden templates are kept but not offered.
CREATE TABLE IF NOT EXISTS Template_PDF (
    Id INTEGER PRIMARY KEY AUTOINCREMENT, Name NVARCHAR(255), Notes NVARCHAR(4000), Hidden BIT NOT NULL DEFAULT 0,
    DocumentPath NVARCHAR(1000), SaveFolder NVARCHAR(1000), SaveFilename NVARCHAR(255), TopBorder INT NOT NULL DEFAULT 0,
    BottomBorder INT NOT NULL DEFAULT 0, LeftBorder INT NOT NULL DEFAULT 0, RightBorder INT NOT NULL DEFAULT 0,
    UsableInOrdersOverview BIT NOT NULL DEFAULT 0, UsableInContactOrders BIT NOT NULL DEFAULT 0
);
