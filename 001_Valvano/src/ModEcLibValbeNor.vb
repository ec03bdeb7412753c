Imports Microsoft.Win32
Imports System.Data.SqlServerCe
Imports System.Data.Sql
Imports System.Data.SqlClient

#Region " Enums globali "

''' <summary>
''' eInsert has value 0, so an unassigned variable of this type reads as insert. CA1008 asks for
''' a zero-valued None member instead.
''' </summary>
<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1008")> _
Public Enum eDaoLoadSqlFormatType
    eInsert
    eUpdate
End Enum

#End Region

''' <summary>
'''     Rappresenta un control utilizzato in form modale per inserire una selezione mediante combo
''' </summary>
''' <remarks></remarks>
Public Interface ICustomComboCtrl
    Property SelectedText() As String
    Property SelectedValue() As Object
    WriteOnly Property SelectionList() As Object

    Event Close(blnValid As Boolean)
End Interface
