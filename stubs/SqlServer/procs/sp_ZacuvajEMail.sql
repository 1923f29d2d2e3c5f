-- Stand-in for SQL Server: procedure sp_ZacuvajEMail (a-email, PodgEMail, and the report window's e-mail:
-- IBMail.VnesiMail after a message went out): the message is kept in the log EMail with the client or
-- card code @Sifra, its description @Opis, sender, recipients, copies, subject, body, attachments, the
-- time @Datum and the login that sent it.
INSERT INTO EMail (Sifra, Opis, EMail_Od, EMail_Za, Cc, Bcc, Subject, Body, Attachment, Datum, Sifra_Oper)
VALUES (@Sifra, @Opis, @EMail_Od, @EMail_Za, @Cc, @Bcc, @Subject, @Body, @Attachment, @Datum, @suser_sname);
