-- IndexTbl_B_Master.mdb: the main index; MainMemo is the user's own note and an update keeps it.
CREATE TABLE MainIndex (FileID TEXT, DaimonID TEXT, NendoCode TEXT, UnivCode TEXT, DaimonNo TEXT, DocExistCode TEXT, AnsExistCode TEXT,
    Bunrui1 TEXT, Bunrui2 TEXT, Bunrui3 TEXT, Bunrui4 TEXT, Bunrui5 TEXT, Bunrui6 TEXT, Bunrui7 TEXT, Bunrui8 TEXT,
    KaihouCode TEXT, NanidoCode TEXT, ExamText TEXT, MainMemo TEXT, ExtraMemo TEXT, UserFlag INTEGER,
    PRIMARY KEY (FileID, DaimonID));
