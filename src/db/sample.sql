-- Sample rows for a run: the clinic's code and name, the server's version, this computer's user.
USE cs2002;
REPLACE INTO setup (su_kwamok, su_no, su_value) VALUES
  ('01', '001', '12345678'), ('01', '005', '예시의원'), ('00', '098', 'V00010001'), ('00', '135', '');
