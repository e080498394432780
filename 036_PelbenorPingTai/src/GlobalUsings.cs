// The C# files name 021's class as PelbeNorPublicEnum.PelbeNorEnum.
global using PelbeNorPublicEnum = Pelbenor.PingTai;
