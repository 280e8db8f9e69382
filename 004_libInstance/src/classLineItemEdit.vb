' Plain data holder pairing an XBRL name with label role, label text and documentation.
Imports clXBRL

Public Class classLineItemEdit
    Property xbrlName As classXbrlName
    Property labelRole As String
    Property label As String
    Property documentation As String
End Class
