-- Texts of lib/GUI and lib/GUIGeski (schema gmgui, DSN GMGUI) (GUI.GDeclaration.EGUIDomain): common captions (1000), the Yes/No
-- questions of GMessageBox (1001), month names (1002), short month names (1003), day names (1004).
SELECT message_source('gmgui');
INSERT INTO gmgui.Message (Domain, Code, Message) VALUES
(1000, 1, 'OK'), (1000, 2, 'Cancel'), (1000, 3, 'Close'), (1000, 4, 'Open'), (1000, 5, 'List'),
(1000, 6, 'Print'), (1000, 7, 'Run'), (1000, 8, 'Dates'), (1000, 9, 'From'), (1000, 10, 'To'),
(1000, 11, 'Yes'), (1000, 12, 'No'), (1000, 13, 'Code'), (1000, 14, 'Edit'), (1000, 15, 'Period'),
(1000, 16, 'Today'), (1000, 17, 'Yesterday'), (1000, 18, 'This week'), (1000, 19, 'Last week'),
(1000, 20, 'This month'), (1000, 21, 'Last month'), (1000, 22, 'Delete'), (1000, 23, 'is used by:'),
(1000, 24, 'Ready'), (1000, 26, 'Version'), (1000, 27, 'Choose'),
(1001, 0, 'Do you want to delete the selection?'),
(1001, 1, 'The changes are not saved. Close anyway?'),
(1001, 2, 'Do you want to quit?'),
(1002, 1, 'January'), (1002, 2, 'February'), (1002, 3, 'March'), (1002, 4, 'April'), (1002, 5, 'May'),
(1002, 6, 'June'), (1002, 7, 'July'), (1002, 8, 'August'), (1002, 9, 'September'), (1002, 10, 'October'),
(1002, 11, 'November'), (1002, 12, 'December'),
(1003, 1, 'Jan'), (1003, 2, 'Feb'), (1003, 3, 'Mar'), (1003, 4, 'Apr'), (1003, 5, 'May'), (1003, 6, 'Jun'),
(1003, 7, 'Jul'), (1003, 8, 'Aug'), (1003, 9, 'Sep'), (1003, 10, 'Oct'), (1003, 11, 'Nov'), (1003, 12, 'Dec'),
(1004, 1, 'Monday'), (1004, 2, 'Tuesday'), (1004, 3, 'Wednesday'), (1004, 4, 'Thursday'), (1004, 5, 'Friday'),
(1004, 6, 'Saturday'), (1004, 7, 'Sunday');
