CREATE TABLE UserAccounts (UserID TEXT PRIMARY KEY, MenuPinned TEXT, SelectedNavTab TEXT);
CREATE TABLE SystemSettings (CSSStyling TEXT);
