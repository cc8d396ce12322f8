' Stand-in for the Office tools runtime (Microsoft.Office.Tools.Excel, Microsoft.Office.Tools.Ribbon and
' Microsoft.Office.Core), which these machines lack: the host-side classes that a workbook customization
' and its ribbon are built on, with only the members that Bank Reconciliation and its host call.
Imports System.ComponentModel
Imports System.Drawing

Namespace Microsoft.Office.Core
    Public Enum RibbonControlSize
        RibbonControlSizeRegular = 0
        RibbonControlSizeLarge = 1
    End Enum
End Namespace

Namespace Microsoft.Office.Tools.Excel

    ''' <summary>What the project's ThisWorkbook inherits: the host's workbook, and the ribbons that the
    ''' customization hands the host.</summary>
    Public Class WorkbookBase
        Private ReadOnly Book As Interop.Excel.Workbook
        Private _ribbons As Ribbon.RibbonBase()

        Public Sub New(workbook As Interop.Excel.Workbook)
            Book = workbook
        End Sub

        Public ReadOnly Property Application As Interop.Excel.Application
            Get
                Return Book.Application
            End Get
        End Property
        Public ReadOnly Property Worksheets As Interop.Excel.Sheets
            Get
                Return Book.Worksheets
            End Get
        End Property
        Public ReadOnly Property Sheets As Interop.Excel.Sheets
            Get
                Return Book.Sheets
            End Get
        End Property
        Public ReadOnly Property ActiveSheet As Object
            Get
                Return Book.ActiveSheet
            End Get
        End Property
        Public Sub Activate()
            Book.Activate()
        End Sub
        Public Sub Save()
            Book.Save()
        End Sub

        Protected Overridable Function CreateRibbonObjects() As Ribbon.RibbonBase()
            Return {}
        End Function
        ''' <summary>The host's part: the customization's ribbons, created once.</summary>
        Public ReadOnly Property Ribbons As Ribbon.RibbonBase()
            Get
                If _ribbons Is Nothing Then _ribbons = CreateRibbonObjects()
                Return _ribbons
            End Get
        End Property
    End Class

    Public Class ApplicationFactory
        Public Function GetRibbonFactory() As Ribbon.RibbonFactory
            Return New Ribbon.RibbonFactory()
        End Function
    End Class

End Namespace

Namespace Microsoft.Office.Tools.Ribbon

    Public Enum RibbonControlIdType
        Custom = 0
        Office = 1
    End Enum

    Public Class RibbonUIEventArgs
        Inherits EventArgs
    End Class
    Public Class RibbonControlEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonControlId
        Public Property ControlIdType As RibbonControlIdType
    End Class

    Public Class RibbonControl
        Public Property Name As String
        Public Property Label As String
        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True
        Public Property ScreenTip As String
        Public Property SuperTip As String
        Public Property ShowImage As Boolean
        Public Property Image As Image
        Public Property ControlSize As Core.RibbonControlSize
        Public Sub SuspendLayout()
        End Sub
        Public Sub ResumeLayout(performLayout As Boolean)
        End Sub
        Public Sub PerformLayout()
        End Sub
    End Class

    Public Class RibbonTab
        Inherits RibbonControl
        Public ReadOnly Property ControlId As New RibbonControlId
        Public ReadOnly Property Groups As New List(Of RibbonGroup)
    End Class

    Public Class RibbonGroup
        Inherits RibbonControl
        Public ReadOnly Property Items As New List(Of RibbonControl)
    End Class

    Public Class RibbonGallery
        Inherits RibbonControl
        Public ReadOnly Property Buttons As New List(Of RibbonButton)
    End Class

    Public Class RibbonButton
        Inherits RibbonControl
        ''' <summary>
        ''' Only PerformClick raises Click in this stub, unlike Office, which raises it when the
        ''' user presses the button.
        ''' </summary>
        Public Event Click(sender As Object, e As RibbonControlEventArgs)
        ''' <summary>The host's part: what a press of the button does.</summary>
        Public Sub PerformClick()
            RaiseEvent Click(Me, New RibbonControlEventArgs())
        End Sub
    End Class

    Public Class RibbonFactory
        Public Function CreateRibbonTab() As RibbonTab
            Return New RibbonTab()
        End Function
        Public Function CreateRibbonGroup() As RibbonGroup
            Return New RibbonGroup()
        End Function
        Public Function CreateRibbonGallery() As RibbonGallery
            Return New RibbonGallery()
        End Function
        Public Function CreateRibbonButton() As RibbonButton
            Return New RibbonButton()
        End Function
    End Class

    Public Class RibbonBase
        Inherits Component
        ''' <summary>
        ''' Only PerformLoad raises Load in this stub, unlike Office, which raises it itself when
        ''' the ribbon is loaded.
        ''' </summary>
        Public Event Load(sender As Object, e As RibbonUIEventArgs)
        Public ReadOnly Property Factory As RibbonFactory
        Public ReadOnly Property Tabs As New List(Of RibbonTab)
        Public Property Name As String
        Public Property RibbonType As String

        Public Sub New(factory As RibbonFactory)
            Me.Factory = factory
        End Sub
        Public Sub SuspendLayout()
        End Sub
        Public Sub ResumeLayout(performLayout As Boolean)
        End Sub
        ''' <summary>The host's part: raises Load once the ribbon is shown.</summary>
        Public Sub PerformLoad()
            RaiseEvent Load(Me, New RibbonUIEventArgs())
        End Sub
    End Class

End Namespace
