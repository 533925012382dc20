-- Server schema that the installer reads: every client file, gzip-compressed, one row each.
CREATE DATABASE IF NOT EXISTS cpm;

CREATE TABLE IF NOT EXISTS cpm.uclickfiles (
    uf_filename      VARCHAR(255) NOT NULL,
    uf_path          VARCHAR(255) NOT NULL DEFAULT '',
    uf_version       CHAR(9)      NOT NULL,
    uf_fileversion   VARCHAR(50)  NOT NULL DEFAULT '',
    uf_lastwritetime DATETIME     NOT NULL,
    uf_file          LONGBLOB     NOT NULL,
    uf_byte          INT          NOT NULL,
    PRIMARY KEY (uf_path, uf_filename)
) DEFAULT CHARSET = utf8mb4;
