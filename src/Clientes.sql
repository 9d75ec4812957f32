-- The table Clientes that frmDgv reads and writes, with three rows. They take Codigo 21 to 23, so
-- the first TESTE row that btnOperacoes inserts takes Codigo 24.
CREATE TABLE Clientes (
    Codigo int IDENTITY(1,1) PRIMARY KEY,
    Nome nvarchar(50),
    Endereco nvarchar(100),
    Cidade nvarchar(50),
    Estado char(2),
    Email nvarchar(100),
    Nascimento datetime,
    Comentarios nvarchar(200)
);
SET IDENTITY_INSERT Clientes ON;
INSERT INTO Clientes (Codigo,Nome,Endereco,Cidade,Estado,Email,Nascimento,Comentarios) VALUES
(21,'Ana Lima','Rua das Flores, 12','Bauru','SP','ana@exemplo.com','1980-03-12T00:00:00','cliente desde 2005'),
(22,'Bruno Costa','Av. Brasil, 450','Marilia','SP','bruno@exemplo.com','1975-11-02T00:00:00',NULL),
(23,'Carla Dias','Rua XV, 8','Curitiba','PR','carla@exemplo.com','1990-07-25T00:00:00',NULL);
SET IDENTITY_INSERT Clientes OFF;
