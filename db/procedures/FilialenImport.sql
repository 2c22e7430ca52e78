-- FilialenImport(@AddressId, @ExtId, @Name, @Zusatz, @Strasse, @Plz, @Ort, @Telefon, @Email, @Web, @Fax, @Zeiten, @Laengengrad, @Breitengrad, @fk_FilialeType0, @fk_FilialeType1, @fk_FilialeType2, @fk_FilialeType3, @fk_FilialeType4, @fk_FilialeType5)
-- 042 Address.ImportExcelXLS, one call a sheet row: the address @AddressId takes the row's values, or, where there is
-- no address of that id (a new row of the sheet has id 0), a new address is made.
IF EXISTS (SELECT 1 FROM FILIALE_ADRESSE WHERE ID_Adresse = @AddressId)
BEGIN
    UPDATE FILIALE_ADRESSE SET ExtId = @ExtId, Name = @Name, Zusatz = @Zusatz, Strasse = @Strasse, Plz = @Plz, Ort = @Ort,
        Telefon = @Telefon, Email = @Email, Web = @Web, Fax = @Fax, Zeiten = @Zeiten, Laengengrad = @Laengengrad,
        Breitengrad = @Breitengrad, fk_FilialeType0 = @fk_FilialeType0, fk_FilialeType1 = @fk_FilialeType1,
        fk_FilialeType2 = @fk_FilialeType2, fk_FilialeType3 = @fk_FilialeType3, fk_FilialeType4 = @fk_FilialeType4,
        fk_FilialeType5 = @fk_FilialeType5
    WHERE ID_Adresse = @AddressId;
END
ELSE
BEGIN
    INSERT INTO FILIALE_ADRESSE (ExtId, Name, Zusatz, Strasse, Plz, Ort, Telefon, Email, Web, Fax, Zeiten, Laengengrad,
        Breitengrad, fk_FilialeType0, fk_FilialeType1, fk_FilialeType2, fk_FilialeType3, fk_FilialeType4, fk_FilialeType5)
    VALUES (@ExtId, @Name, @Zusatz, @Strasse, @Plz, @Ort, @Telefon, @Email, @Web, @Fax, @Zeiten, @Laengengrad,
        @Breitengrad, @fk_FilialeType0, @fk_FilialeType1, @fk_FilialeType2, @fk_FilialeType3, @fk_FilialeType4, @fk_FilialeType5);
END
