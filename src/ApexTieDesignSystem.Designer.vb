<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ApexTieDesignSystem
    Inherits ASBaseLibrary.ASPropertyPageBase

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents ApexSystemTypeList As AxASTCONTROLSLib.AxAstComboTableControl
    Private WithEvents SettingOut1Edit As AxASTCONTROLSLib.AxAstUnitControl
    Private WithEvents SettingOut2Edit As AxASTCONTROLSLib.AxAstUnitControl
    Private WithEvents SettingOut3Edit As AxASTCONTROLSLib.AxAstUnitControl
    Private WithEvents ApexTiePlacementList As AxASTCONTROLSLib.AxAstComboTableControl
    Friend WithEvents ApexTiePicture As AxASTCONTROLSLib.AxAstControls

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ApexTieDesignSystem))
        Me.ApexSystemTypeList = New AxASTCONTROLSLib.AxAstComboTableControl()
        Me.SettingOut1Edit = New AxASTCONTROLSLib.AxAstUnitControl()
        Me.SettingOut2Edit = New AxASTCONTROLSLib.AxAstUnitControl()
        Me.SettingOut3Edit = New AxASTCONTROLSLib.AxAstUnitControl()
        Me.ApexTiePlacementList = New AxASTCONTROLSLib.AxAstComboTableControl()
        Me.ApexTiePicture = New AxASTCONTROLSLib.AxAstControls()
        CType(Me.ApexSystemTypeList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SettingOut1Edit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SettingOut2Edit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SettingOut3Edit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ApexTiePlacementList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ApexTiePicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ApexSystemTypeList
        '
        Me.ApexSystemTypeList.Location = New System.Drawing.Point(8, 8)
        Me.ApexSystemTypeList.Name = "ApexSystemTypeList"
        Me.ApexSystemTypeList.OcxState = CType(resources.GetObject("ApexSystemTypeList.OcxState"), System.Windows.Forms.AxHost.State)
        Me.ApexSystemTypeList.Size = New System.Drawing.Size(300, 21)
        Me.ApexSystemTypeList.TabIndex = 1
        '
        'SettingOut1Edit
        '
        Me.SettingOut1Edit.Location = New System.Drawing.Point(8, 32)
        Me.SettingOut1Edit.Name = "SettingOut1Edit"
        Me.SettingOut1Edit.OcxState = CType(resources.GetObject("SettingOut1Edit.OcxState"), System.Windows.Forms.AxHost.State)
        Me.SettingOut1Edit.Size = New System.Drawing.Size(280, 21)
        Me.SettingOut1Edit.TabIndex = 2
        '
        'SettingOut2Edit
        '
        Me.SettingOut2Edit.Location = New System.Drawing.Point(8, 56)
        Me.SettingOut2Edit.Name = "SettingOut2Edit"
        Me.SettingOut2Edit.OcxState = CType(resources.GetObject("SettingOut2Edit.OcxState"), System.Windows.Forms.AxHost.State)
        Me.SettingOut2Edit.Size = New System.Drawing.Size(280, 21)
        Me.SettingOut2Edit.TabIndex = 3
        '
        'SettingOut3Edit
        '
        Me.SettingOut3Edit.Location = New System.Drawing.Point(8, 80)
        Me.SettingOut3Edit.Name = "SettingOut3Edit"
        Me.SettingOut3Edit.OcxState = CType(resources.GetObject("SettingOut3Edit.OcxState"), System.Windows.Forms.AxHost.State)
        Me.SettingOut3Edit.Size = New System.Drawing.Size(280, 21)
        Me.SettingOut3Edit.TabIndex = 4
        '
        'ApexTiePlacementList
        '
        Me.ApexTiePlacementList.Location = New System.Drawing.Point(8, 104)
        Me.ApexTiePlacementList.Name = "ApexTiePlacementList"
        Me.ApexTiePlacementList.OcxState = CType(resources.GetObject("ApexTiePlacementList.OcxState"), System.Windows.Forms.AxHost.State)
        Me.ApexTiePlacementList.Size = New System.Drawing.Size(300, 21)
        Me.ApexTiePlacementList.TabIndex = 5
        '
        'ApexTiePicture
        '
        Me.ApexTiePicture.Location = New System.Drawing.Point(312, 8)
        Me.ApexTiePicture.Name = "ApexTiePicture"
        Me.ApexTiePicture.OcxState = CType(resources.GetObject("ApexTiePicture.OcxState"), System.Windows.Forms.AxHost.State)
        Me.ApexTiePicture.Size = New System.Drawing.Size(200, 200)
        Me.ApexTiePicture.TabIndex = 6
        '
        'ApexTieDesignSystem
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(517, 229)
        Me.Controls.Add(Me.ApexTiePicture)
        Me.Controls.Add(Me.ApexTiePlacementList)
        Me.Controls.Add(Me.SettingOut3Edit)
        Me.Controls.Add(Me.SettingOut2Edit)
        Me.Controls.Add(Me.SettingOut1Edit)
        Me.Controls.Add(Me.ApexSystemTypeList)
        Me.Name = "ApexTieDesignSystem"
        CType(Me.ApexSystemTypeList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SettingOut1Edit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SettingOut2Edit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SettingOut3Edit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ApexTiePlacementList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ApexTiePicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
