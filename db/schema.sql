-- The tables and the procedure that GeneracionEtiqueta reads (SQL Server, T-SQL).
CREATE TABLE TIMPRESORA (
    tCaja NVARCHAR(12) NOT NULL,
    lVineta BIT NOT NULL,
    nHeightVineta INT NOT NULL,
    nWidthVineta INT NOT NULL
)
GO
CREATE TABLE vproducto (
    codigo NVARCHAR(7) NOT NULL PRIMARY KEY,
    tBarra NVARCHAR(20),
    Moneda NVARCHAR(5),
    nPrecioVenta DECIMAL(10,2),
    tResumido NVARCHAR(30),
    tTipo NVARCHAR(2),
    tGrupo NVARCHAR(2),
    tSubgrupo NVARCHAR(4)
)
GO
-- An empty filter matches every product.
CREATE PROCEDURE SP_GENERA_ETIQUETA @tTipo NVARCHAR(2), @tGrupo NVARCHAR(2), @tSubgrupo NVARCHAR(4)
AS
SELECT codigo AS Codigo, tBarra, Moneda, CONVERT(NVARCHAR, CONVERT(DECIMAL(10,2), nPrecioVenta)) AS Precio, tResumido
FROM vproducto
WHERE (@tTipo = N'' OR tTipo = @tTipo)
  AND (@tGrupo = N'' OR tGrupo = @tGrupo)
  AND (@tSubgrupo = N'' OR tSubgrupo = @tSubgrupo)
ORDER BY codigo
GO
