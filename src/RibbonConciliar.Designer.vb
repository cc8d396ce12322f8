Partial Class RibbonConciliar
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Necesario para admitir el Diseñador de componentes
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'El Diseñador de componentes requiere esta llamada.
        Me.InitializeComponent()

    End Sub

    'Limpiar los recursos que se estén utilizando.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de componentes
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de componentes necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de componentes.  No lo modifique
    'usando el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ConciliarBanco = Me.Factory.CreateRibbonTab
        Me.GroupDatosExternos = Me.Factory.CreateRibbonGroup
        Me.GalleryDatosExternos = Me.Factory.CreateRibbonGallery
        Me.GroupParametros = Me.Factory.CreateRibbonGroup
        Me.GroupConciliar = Me.Factory.CreateRibbonGroup
        Me.GroupPreparar = Me.Factory.CreateRibbonGroup
        Me.GroupReporte = Me.Factory.CreateRibbonGroup
        Me.ButtonParametros = Me.Factory.CreateRibbonButton
        Me.ButtonConciliar = Me.Factory.CreateRibbonButton
        Me.GalleryPrepararLibro = Me.Factory.CreateRibbonGallery
        Me.ButtonLimpiar = Me.Factory.CreateRibbonButton
        Me.ButtonLimpiarHoja = Me.Factory.CreateRibbonButton
        Me.ButtonEliminarFilas = Me.Factory.CreateRibbonButton
        Me.ButtonReporte = Me.Factory.CreateRibbonButton
        Me.ConciliarBanco.SuspendLayout()
        Me.GroupDatosExternos.SuspendLayout()
        Me.GroupParametros.SuspendLayout()
        Me.GroupConciliar.SuspendLayout()
        Me.GroupPreparar.SuspendLayout()
        Me.GroupReporte.SuspendLayout()
        Me.SuspendLayout()
        '
        'ConciliarBanco
        '
        Me.ConciliarBanco.ControlId.ControlIdType = Microsoft.Office.Tools.Ribbon.RibbonControlIdType.Office
        Me.ConciliarBanco.Groups.Add(Me.GroupDatosExternos)
        Me.ConciliarBanco.Groups.Add(Me.GroupParametros)
        Me.ConciliarBanco.Groups.Add(Me.GroupConciliar)
        Me.ConciliarBanco.Groups.Add(Me.GroupPreparar)
        Me.ConciliarBanco.Groups.Add(Me.GroupReporte)
        Me.ConciliarBanco.Label = "Bank Reconciliation"
        Me.ConciliarBanco.Name = "ConciliarBanco"
        '
        'GroupDatosExternos
        '
        Me.GroupDatosExternos.Items.Add(Me.GalleryDatosExternos)
        Me.GroupDatosExternos.Name = "GroupDatosExternos"
        '
        'GalleryDatosExternos
        '
        Me.GalleryDatosExternos.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.GalleryDatosExternos.Enabled = False
        Me.GalleryDatosExternos.Label = "Get external data"
        Me.GalleryDatosExternos.Name = "GalleryDatosExternos"
        Me.GalleryDatosExternos.ScreenTip = "External data"
        Me.GalleryDatosExternos.ShowImage = True
        Me.GalleryDatosExternos.SuperTip = "Get data from another excel workbook or text file"
        Me.GalleryDatosExternos.Visible = False
        '
        'GroupParametros
        '
        Me.GroupParametros.Items.Add(Me.ButtonParametros)
        Me.GroupParametros.Name = "GroupParametros"
        '
        'GroupConciliar
        '
        Me.GroupConciliar.Items.Add(Me.ButtonConciliar)
        Me.GroupConciliar.Name = "GroupConciliar"
        '
        'GroupPreparar
        '
        Me.GroupPreparar.Items.Add(Me.GalleryPrepararLibro)
        Me.GroupPreparar.Name = "GroupPreparar"
        '
        'GroupReporte
        '
        Me.GroupReporte.Items.Add(Me.ButtonReporte)
        Me.GroupReporte.Name = "GroupReporte"
        '
        'ButtonParametros
        '
        Me.ButtonParametros.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.ButtonParametros.Image = Global.Bank_Reconciliation.My.Resources.Resources.Llaves
        Me.ButtonParametros.Label = "Matching Rules"
        Me.ButtonParametros.Name = "ButtonParametros"
        Me.ButtonParametros.ScreenTip = "Matching Rules"
        Me.ButtonParametros.ShowImage = True
        Me.ButtonParametros.SuperTip = "Select matching rules to reconcile, according to the selected, the cells do not " &
    "have to be empty."
        '
        'ButtonConciliar
        '
        Me.ButtonConciliar.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.ButtonConciliar.Image = Global.Bank_Reconciliation.My.Resources.Resources.CheckBox
        Me.ButtonConciliar.Label = "Reconcile"
        Me.ButtonConciliar.Name = "ButtonConciliar"
        Me.ButtonConciliar.ScreenTip = "Reconcile"
        Me.ButtonConciliar.ShowImage = True
        Me.ButtonConciliar.SuperTip = "Make the reconciliation"
        '
        'GalleryPrepararLibro
        '
        Me.GalleryPrepararLibro.Buttons.Add(Me.ButtonLimpiar)
        Me.GalleryPrepararLibro.Buttons.Add(Me.ButtonLimpiarHoja)
        Me.GalleryPrepararLibro.Buttons.Add(Me.ButtonEliminarFilas)
        Me.GalleryPrepararLibro.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.GalleryPrepararLibro.Image = Global.Bank_Reconciliation.My.Resources.Resources.Engranajes
        Me.GalleryPrepararLibro.Label = "Prepare Worksheet"
        Me.GalleryPrepararLibro.Name = "GalleryPrepararLibro"
        Me.GalleryPrepararLibro.ScreenTip = "Prepare workbook"
        Me.GalleryPrepararLibro.ShowImage = True
        Me.GalleryPrepararLibro.SuperTip = "Prepare workbook for another reconciliation, delete rows without data."
        '
        'ButtonLimpiar
        '
        Me.ButtonLimpiar.Label = "Clear Workbook"
        Me.ButtonLimpiar.Name = "ButtonLimpiar"
        Me.ButtonLimpiar.ScreenTip = "Clear this Workbook to do another Reconciliation"
        '
        'ButtonLimpiarHoja
        '
        Me.ButtonLimpiarHoja.Label = "Clear Worksheet"
        Me.ButtonLimpiarHoja.Name = "ButtonLimpiarHoja"
        Me.ButtonLimpiarHoja.ScreenTip = "Clear this Worksheet"
        '
        'ButtonEliminarFilas
        '
        Me.ButtonEliminarFilas.Label = "Delete Empty Rows"
        Me.ButtonEliminarFilas.Name = "ButtonEliminarFilas"
        Me.ButtonEliminarFilas.ScreenTip = "Delete empty rows"
        '
        'ButtonReporte
        '
        Me.ButtonReporte.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.ButtonReporte.Image = Global.Bank_Reconciliation.My.Resources.Resources.BankIcon
        Me.ButtonReporte.Label = "Bank Reconciliation Statement"
        Me.ButtonReporte.Name = "ButtonReporte"
        Me.ButtonReporte.ScreenTip = "Bank Reconciliation Statement"
        Me.ButtonReporte.ShowImage = True
        Me.ButtonReporte.SuperTip = "Bank Reconciliation Statement"
        '
        'RibbonConciliar
        '
        Me.Name = "RibbonConciliar"
        Me.RibbonType = "Microsoft.Excel.Workbook"
        Me.Tabs.Add(Me.ConciliarBanco)
        Me.ConciliarBanco.ResumeLayout(False)
        Me.ConciliarBanco.PerformLayout()
        Me.GroupDatosExternos.ResumeLayout(False)
        Me.GroupDatosExternos.PerformLayout()
        Me.GroupParametros.ResumeLayout(False)
        Me.GroupParametros.PerformLayout()
        Me.GroupConciliar.ResumeLayout(False)
        Me.GroupConciliar.PerformLayout()
        Me.GroupPreparar.ResumeLayout(False)
        Me.GroupPreparar.PerformLayout()
        Me.GroupReporte.ResumeLayout(False)
        Me.GroupReporte.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ConciliarBanco As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents GroupDatosExternos As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents GalleryDatosExternos As Microsoft.Office.Tools.Ribbon.RibbonGallery
    Friend WithEvents GroupParametros As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents ButtonParametros As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents GroupConciliar As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents ButtonConciliar As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents GroupPreparar As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents GalleryPrepararLibro As Microsoft.Office.Tools.Ribbon.RibbonGallery
    Friend WithEvents ButtonLimpiar As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents ButtonEliminarFilas As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents GroupReporte As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents ButtonReporte As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents ButtonLimpiarHoja As Microsoft.Office.Tools.Ribbon.RibbonButton
End Class
