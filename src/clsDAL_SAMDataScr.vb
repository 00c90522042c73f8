' Declares helper objects, parameter collections and result, error message and language fields.
' Every helper except ObjTTdll is created when an instance is built.
#Region " Imports "

Imports TTFRW = WELNONOFRW.FRW
Imports TTDB = TTDataAccess.FRW.TTDataAccess
Imports System

#End Region

Public Class clsDAL_SAMDataScr

    Private ObjTTdll As TTFRW.TTDeveloper.StrManip
    Private ColParName, ColParValue As Collection
    Private objTxn As New TTDB.DAComCon
    Private objxml As New TTFRW.TTXMLMessage.clsXMLMessage
    Private objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private objuna As New TTFRW.TTUnAuthorized.TTUnAuthorized
    Private intResult As Integer
    Private strerrmsg As String
    Private StrLclRet(2) As String
    'glbals used in functions 
    Private strlang As String

End Class
