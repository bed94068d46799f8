-- Stand-in for the Access file "DATOS version.mdb": the table articulos for SQLite (see OleDb.vb).
-- sqlite3 "DATOS version.mdb" < stubs/articulos.sql
CREATE TABLE articulos (
    Fecha TEXT,
    PLU TEXT PRIMARY KEY,
    Detalle TEXT,
    Depto INTEGER,
    Venta REAL,
    Venta2 REAL,
    Pesable INTEGER,
    Actualizar TEXT,
    DetalleC TEXT,
    StockCarga REAL,
    StockMin REAL,
    Stock REAL,
    Stockmax REAL,
    Costo REAL,
    Iva REAL,
    VentaAnt REAL,
    CostoIva REAL,
    Markup INTEGER,
    Enlace TEXT,
    Imprime INTEGER,
    Umedida INTEGER,
    Tipo INTEGER,
    Baja TEXT
);
