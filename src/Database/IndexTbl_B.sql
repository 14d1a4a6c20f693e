-- IndexTbl_B.mdb: the installation's index tables.
CREATE TABLE BunruiIndex (BunruiCode TEXT PRIMARY KEY, Lebel TEXT, DaiBunruiCode TEXT, ChuBunruiCode TEXT, BunruiName TEXT, BunruiName2 TEXT);
CREATE TABLE FileIndex (FileID TEXT PRIMARY KEY, NendoCode TEXT, UnivCode TEXT, FileNo TEXT, NitteiInfo TEXT, GakubuInfo TEXT, GakubuCode TEXT, NyushiInfo TEXT);
CREATE TABLE UnivIndex (UnivCode TEXT PRIMARY KEY, UnivName TEXT, Furigana TEXT, PrefCode TEXT, AiueoCode TEXT, KousyuCode TEXT);
CREATE TABLE YearSelect (Nendo INTEGER PRIMARY KEY, [Select] BOOLEAN);
