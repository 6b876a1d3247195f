' Declares a memberless class beside imports of NPOI's .xls and .xlsx workbook namespaces.
Imports NPOI.HSSF.UserModel
Imports NPOI.XSSF.UserModel

Public Class ExcelImporter

End Class
