-- Tables of the Access databases: Csfkeyin.mdb (beside the program) and ANS.mdb (save folder,
-- window mode 5). On this platform each .mdb is a SQLite file made from this script:
--   sqlite3 Csfkeyin.mdb < schema.sql
CREATE TABLE personal_student (ID TEXT, StuName TEXT, ClassNum TEXT, CurrentUser BOOLEAN);
CREATE TABLE TestScore_Student (ID TEXT, StuName TEXT, TestNum TEXT, Tno TEXT, Score1 REAL, Err1 REAL,
  Score2 REAL, Err2 REAL, Score REAL, Err REAL, SubtractScore TEXT, Keyin TEXT, TestDay DATETIME,
  Localhostname TEXT);
CREATE TABLE TempScore (ID TEXT, StuName TEXT, ClassNum TEXT, Topic TEXT, Tno TEXT, Keyin TEXT,
  UseTime TEXT, TotTime TEXT, TotalChr INTEGER, RightChr INTEGER, ErrChr INTEGER, ErrPercen REAL,
  Average REAL, TestDate TEXT);
CREATE TABLE OfflineScore (SessionSeatNo TEXT, Tno TEXT, Score1 REAL, Err1 REAL, Score2 REAL,
  Err2 REAL, Score3 REAL, Err3 REAL);
CREATE TABLE KeyIn (ExamPlaceNo TEXT, ExamNo TEXT, UserID TEXT, ExamPaperNo TEXT, Score1 REAL,
  Err1 REAL, Score2 REAL, Err2 REAL, Score REAL, Err REAL, ExamDate TEXT);
