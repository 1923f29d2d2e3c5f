-- Stand-in for SQL Server: procedure sp_Daj_UDFIzv @Meni (PodgOpst: the user-defined reports
-- offered on a report screen): the title, procedure and layout file of each report kept for the
-- menu code in UDFIzv (seed/98zp-konv.sql; seed/99w-unv4.sql keeps one for a-pregkomint); without
-- any a screen hides the choice.
SELECT Naslov, Procedura, XML FROM UDFIzv WHERE Meni = @Meni ORDER BY Naslov;
