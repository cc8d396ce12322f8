Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The values the modules share: the run flag, row counters, the matching rules read from the
''' Matching Rules form, and the host's worksheet functions.
''' </summary>
Public Module Variables
    Public seguir As Boolean
    Public totalfilas, filaInicio, contarhojas, i, j, x, y As Long
    Public valorCelda1 As Double
    Public ValorRepetido As Long
    Public seleccion As Object
    Public parametro As New FormParametros
    Public parametro1, parametro2, parametro3, parametro4, parametro5, parametro6, parametro7, parametro8, parametro9, parametro10, parametro11, parametro12 As Boolean
    Public parametrohabilitar, parametrohabilitarresaltar As Boolean
    Public ValorTolerancia As Double
    Public formula As Excel.WorksheetFunction = Globals.ThisWorkbook.Application.WorksheetFunction
End Module
