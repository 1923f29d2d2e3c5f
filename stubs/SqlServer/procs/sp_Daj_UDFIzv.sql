-- Stand-in for SQL Server: procedure sp_Daj_UDFIzv @Meni (PodgOpst: the user-defined reports a
-- report screen offers in its list, title, procedure and layout). The stand-in stores no
-- user-defined reports, so there are none for any menu code and the list stays hidden.
SELECT NULL AS Naslov, NULL AS Procedura, NULL AS XML WHERE 0;
