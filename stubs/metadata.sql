-- The metadata database that describes the application forms, as an SQLite file for the OleDb
-- stand-in: each form, its pages (one barcode template id each), the scanned fields of a page and
-- where their answers go in the XML documents.
CREATE TABLE ApplicationForms (
  ID_AppForm INTEGER PRIMARY KEY,
  NameOfForm TEXT COLLATE NOCASE,
  XMLDocumentTemplate TEXT COLLATE NOCASE,
  DataSpaceXMLDocument TEXT COLLATE NOCASE,
  SendToEmailAddress TEXT COLLATE NOCASE
);
CREATE TABLE AppFormPages (
  ID_AppFormPage INTEGER PRIMARY KEY,
  ID_AppForm INTEGER,
  TemplateID TEXT COLLATE NOCASE,
  PageNumber TEXT COLLATE NOCASE
);
CREATE TABLE XMLdocFields (
  ID_XMLDocField INTEGER PRIMARY KEY,
  XMLElementName TEXT COLLATE NOCASE,
  XMLParentage TEXT COLLATE NOCASE
);
CREATE TABLE Fields (
  ID_Field INTEGER PRIMARY KEY,
  ID_AppFormPage INTEGER,
  ID_XMLDocField INTEGER,
  ScanImageFieldName TEXT COLLATE NOCASE,
  QuestionText TEXT COLLATE NOCASE,
  XMLElementName TEXT COLLATE NOCASE,
  XMLParentage TEXT COLLATE NOCASE
);
