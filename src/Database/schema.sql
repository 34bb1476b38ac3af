CREATE TABLE IF NOT EXISTS MasterSettings (Id int auto_increment primary key, Name varchar(100), Value text);
