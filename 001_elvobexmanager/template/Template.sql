-- The layout 4.0.0.162 of a structure file, in Jet SQL, one statement a line. MakeTemplate runs it
-- on an empty file; the program's own code then adds the root node and item, the project ID and
-- the signature.
CREATE TABLE Information (ID COUNTER, Parameter TEXT(255), Wert1 TEXT(255), Wert2 MEMO, Wert3 INTEGER, [Binary] LONGBINARY)
CREATE TABLE LocalInfo (VKey TEXT(255), StringValue TEXT(255), MemoValue MEMO, NumValue INTEGER, OLEValue OLEOBJECT)
CREATE TABLE [Log] ([Date] DATETIME, Action SHORT, Mode SHORT, [User] TEXT(30), NodeID INTEGER, GUID GUID)
CREATE TABLE TxtIndex (Keyword TEXT(100), SubTopic TEXT(100), ItemGUID GUID NOT NULL)
CREATE INDEX Keyword ON TxtIndex (Keyword)
CREATE TABLE Nodes (ID COUNTER, ParentID INTEGER, Pos DOUBLE, NodeReadOnly SHORT, ItemGUID GUID NOT NULL, Fertile BIT, ListChildren SHORT NOT NULL, StructChildren SHORT NOT NULL, StructElem BIT NOT NULL, ListElem BIT NOT NULL)
CREATE INDEX PrimaryKey ON Nodes (ID) WITH PRIMARY
CREATE INDEX ItemGUID ON Nodes (ItemGUID)
CREATE TABLE Items (GUID GUID DEFAULT GenGUID(), Title TEXT(200), [Text] MEMO, Path MEMO, Target TEXT(255), TargetType INTEGER, DocType INTEGER, SortPriority INTEGER, ReadOnly SHORT, RefDate DATETIME, TextFormat SHORT NOT NULL, ParentCount SHORT NOT NULL, Icon LONGBINARY, Provider SHORT NOT NULL, SourcePath MEMO, SourceProvider SHORT NOT NULL DEFAULT 0)
CREATE INDEX [GUID] ON Items ([GUID]) WITH PRIMARY
INSERT INTO Information (Parameter, Wert1) VALUES ('DBVersion', '4.0.0.162')
INSERT INTO Information (Parameter, Wert1) VALUES ('MinViewerVersion', '4.0.0.0')
INSERT INTO Information (Parameter, Wert3) VALUES ('DBRoot', 0)
