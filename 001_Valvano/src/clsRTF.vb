''' <summary>
''' Sample runs the inherited ReportAutoRes on a report string, with DBNull and True.
''' </summary>
Public Class clsRTF
    Inherits clsEcRtfSplit


#Region "   Constructors Summary"
    Sub New()

        MyBase.New()

    End Sub
#End Region


    Sub Sample(ByVal vstrRpt As String)

        Me.ReportAutoRes(vstrRpt, System.DBNull.Value, True)

    End Sub


End Class
