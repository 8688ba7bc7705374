-- MapInfo's map catalog in a PostGIS database: the tables MapInfo shows as maps, with their spatial column and
-- coordinate system. PostGis/Data.vb reads it (Mappable, MappableColumn, CoordSysString) and writes it
-- (MakeMappable, RemoveMappable). MapInfo Pro makes it when a database is first made mappable.
CREATE SCHEMA IF NOT EXISTS mapinfo;
CREATE TABLE IF NOT EXISTS mapinfo.mapinfo_mapcatalog (
    spatialtype double precision,
    tablename varchar(32),
    ownername varchar(32),
    spatialcolumn varchar(32),
    db_x_ll double precision,
    db_y_ll double precision,
    db_x_ur double precision,
    db_y_ur double precision,
    view_x_ll double precision,
    view_y_ll double precision,
    view_x_ur double precision,
    view_y_ur double precision,
    coordinatesystem varchar(254),
    symbol varchar(254),
    xcolumnname varchar(32),
    ycolumnname varchar(32),
    renditiontype integer,
    renditioncolumn varchar(32),
    renditiontable varchar(32),
    number_rows integer
);
