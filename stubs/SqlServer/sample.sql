-- Sample data for the SQL Server stand-in: two serial letters and the document table they are checked against.
-- Letter 1 has three recipients, whose third document is missing from dokument; all of letter 2's are there.
CREATE TABLE edex_sb_empfaenger (serienbriefnr INTEGER, bezeichnung TEXT, resultatdatei BLOB);
CREATE TABLE dokument (dokumentid TEXT, nrpar00 INTEGER);

INSERT INTO edex_sb_empfaenger VALUES (1, 'Zinsanpassung', CAST('<NewDataSet>
  <Empfaenger><Partnernr>4711</Partnernr><Dokumentid>D1001</Dokumentid><Name>Muster</Name></Empfaenger>
  <Empfaenger><Partnernr>4712</Partnernr><Dokumentid>D1002</Dokumentid><Name>Meier</Name></Empfaenger>
  <Empfaenger><Partnernr>4713</Partnernr><Dokumentid>D1003</Dokumentid><Name>Huber</Name></Empfaenger>
  <Serienbrief><Serienbriefnr>1</Serienbriefnr><Ersteller>admin</Ersteller></Serienbrief>
  <Layout><Vorlage>Zinsanpassung.dot</Vorlage></Layout>
</NewDataSet>' AS BLOB));
INSERT INTO edex_sb_empfaenger VALUES (2, 'Jahresauszug', CAST('<NewDataSet>
  <Empfaenger><Partnernr>4711</Partnernr><Dokumentid>D2001</Dokumentid><Name>Muster</Name></Empfaenger>
  <Empfaenger><Partnernr>4712</Partnernr><Dokumentid>D2002</Dokumentid><Name>Meier</Name></Empfaenger>
  <Serienbrief><Serienbriefnr>2</Serienbriefnr><Ersteller>admin</Ersteller></Serienbrief>
  <Layout><Vorlage>Jahresauszug.dot</Vorlage></Layout>
</NewDataSet>' AS BLOB));

INSERT INTO dokument VALUES ('D1001', 4711), ('D1002', 4712), ('D2001', 4711), ('D2002', 4712);
