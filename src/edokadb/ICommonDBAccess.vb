' Declares the LLBLError enum, whose only member, AllOk, has value 0. Also declares a
' parameterless contract of three Boolean write methods and two DataTable reads, so implementers
' keep their keys in their own state.
Imports System.Data
Imports System.Data.SqlClient
Imports Word = Microsoft.Office.Interop.Word
Imports office = Microsoft.Office.Interop.Word
Imports Microsoft.Office.Core

Namespace edokadb
Public Enum LLBLError
    AllOk
End Enum

Public Interface ICommonDBAccess

    Function Insert() As Boolean
    Function Update() As Boolean
    Function Delete() As Boolean

    Function SelectOne() As DataTable
    Function SelectAll() As DataTable

End Interface

End Namespace
