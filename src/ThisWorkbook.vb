Imports Microsoft.Office.Tools.Ribbon

''' <summary>
''' The workbook the host opens: it makes itself known through Globals and hands the host the
''' ribbon tab "Bank Reconciliation".
''' </summary>
Public Class ThisWorkbook
    Inherits Microsoft.Office.Tools.Excel.WorkbookBase

    Public Sub New(workbook As Microsoft.Office.Interop.Excel.Workbook)
        MyBase.New(workbook)
        Globals.ThisWorkbook = Me
    End Sub

    Protected Overrides Function CreateRibbonObjects() As RibbonBase()
        Return {New RibbonConciliar()}
    End Function
End Class

Friend NotInheritable Class Globals
    Friend Shared Property ThisWorkbook As ThisWorkbook
    Friend Shared ReadOnly Property Factory As New Microsoft.Office.Tools.Excel.ApplicationFactory
End Class
