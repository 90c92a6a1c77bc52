-- The params database of the add-on.
CREATE TABLE IF NOT EXISTS "CRTasks" ("Code" varchar(50) PRIMARY KEY, "Name" varchar(100) NOT NULL DEFAULT '');
CREATE TABLE IF NOT EXISTS "CRPlanifs" ("Code" varchar(50) PRIMARY KEY, "Task" varchar(50) NOT NULL, "Name" varchar(100) NOT NULL DEFAULT '');
CREATE TABLE IF NOT EXISTS "CRFiles" ("Code" varchar(50) PRIMARY KEY, "Task" varchar(50) NOT NULL, "Name" varchar(254) NOT NULL DEFAULT '');
CREATE TABLE IF NOT EXISTS "CRExports" ("Code" varchar(50) PRIMARY KEY, "File" varchar(50) NOT NULL, "Name" varchar(100) NOT NULL DEFAULT '');
