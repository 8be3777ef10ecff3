' Declares the controls and the few fields of form state for a Windows Forms class split across
' partial files. There is one favourites checkbox per fitting category. The same Kd, Ki and K1
' label pairs repeat for bends, valves and check valves. WithEvents on the controls lets Handles
' clauses bind to their events.
Imports Northwoods.Go
Imports DevExpress.Utils
Imports DevExpress.XtraCharts
Imports DevExpress.XtraCharts.Wizard
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports ExtensionMethods
Imports EGIS.ShapeFileLib

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class AddLossPipeForm
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents IML_AreaChange As System.Windows.Forms.ImageList
    ''' <summary>
    ''' The seven checkboxes cover bend, flange, valve, check valve, orifice, entrance and other, in
    ''' that order.
    ''' </summary>
    Friend WithEvents CHK_ShowFavorites_Bend As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_ShowFavorites_Flange As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_ShowFavorites_Valve As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_ShowFavorites_CheckValve As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_ShowFavorites_Orifice As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_ShowFavorites_Entrance As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_ShowFavorites_Other As System.Windows.Forms.CheckBox
    Friend WithEvents BTN_UserDefault As System.Windows.Forms.Button
    Friend WithEvents BTN_SetAsDefault As System.Windows.Forms.Button
    ''' <summary>
    ''' Within each category the labels come in pairs, an LBL_Loss label beside a plain LBL_ label,
    ''' for each of Kd, Ki and K1.
    ''' </summary>
    Friend WithEvents LBL_LossKd_Bends As System.Windows.Forms.Label
    Friend WithEvents LBL_Kd_Bends As System.Windows.Forms.Label
    Friend WithEvents LBL_LossKi_Bends As System.Windows.Forms.Label
    Friend WithEvents LBL_Ki_Bends As System.Windows.Forms.Label
    Friend WithEvents LBL_LossK1_Bends As System.Windows.Forms.Label
    Friend WithEvents LBL_K1_Bends As System.Windows.Forms.Label
    Friend WithEvents LBL_LossKd_Valves As System.Windows.Forms.Label
    Friend WithEvents LBL_Kd_Valves As System.Windows.Forms.Label
    Friend WithEvents LBL_LossKi_Valves As System.Windows.Forms.Label
    Friend WithEvents LBL_Ki_Valves As System.Windows.Forms.Label
    Friend WithEvents LBL_LossK1_Valves As System.Windows.Forms.Label
    Friend WithEvents LBL_K1_Valves As System.Windows.Forms.Label
    Friend WithEvents LBL_LossKd_CheckValves As System.Windows.Forms.Label
    Friend WithEvents LBL_Kd_CheckValves As System.Windows.Forms.Label
    Friend WithEvents LBL_LossKi_CheckValves As System.Windows.Forms.Label
    Friend WithEvents LBL_Ki_CheckValves As System.Windows.Forms.Label
    Friend WithEvents LBL_LossK1_CheckValves As System.Windows.Forms.Label
    Friend WithEvents LBL_K1_CheckValves As System.Windows.Forms.Label
#End Region
    ''' <summary>
    ''' This is Single precision, so it holds about seven significant digits.
    ''' </summary>
    Public PipeDiameter As Single
    ''' <summary>
    ''' As a Boolean field it starts as False until code sets it.
    ''' </summary>
    Private mvarCancelled As Boolean
    ''' <summary>
    ''' As a String field it starts as Nothing rather than an empty string.
    ''' </summary>
    Private mvarLossDataString As String
    ''' <summary>
    ''' It starts as False, so events run normally until it is set.
    ''' </summary>
    Private LoadFlag As Boolean '*** Used to keep batch load from firing events

    Private Const ACStartTag As Integer = -9999

End Class
