' Declares a class with no fields, properties or methods.
Imports System.Data.SqlClient

Public Class DAL_FRWBusnsRuleLink

End Class
