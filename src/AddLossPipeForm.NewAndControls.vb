' Partial definition of a Windows Forms dialog for a pipe's additional losses, holding its
' per-category loss state, its constructor and disposal, and the control fields for its summary,
' bends and valves tabs. The two eight-slot arrays share one category index, so a total K and an
' item count are read and written as a pair. The constructor runs the base Form setup before
' InitializeComponent, and Dispose releases the components container only on an explicit dispose
' before handing off to the base class. Option Strict Off permits implicit narrowing conversions
' and late binding throughout this part of the class.
Option Strict Off
Option Explicit On
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic

Partial Friend Class AddLossPipeForm
	Inherits System.Windows.Forms.Form
    '
    '*********************form level variable definitions
    '
    Private mvarTotalCatK(7) As Single 'variable to store K value for each of the eight categories
    ''' <summary>
    ''' Parallel to mvarTotalCatK, so the same index must refer to the same category in both arrays.
    ''' </summary>
    Private mvarCatCount(7) As Integer 'variable to store the number of items for each category that have non-zero quantity
#Region "Windows Form Designer generated code "
    ''' <summary>
    ''' DebuggerNonUserCode makes the debugger treat this constructor as non-user code and step over
    ''' it by default.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        ' The base Form is constructed first, and the WithEvents fields below stay Nothing until
        ' something assigns them.
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' True means an explicit Dispose call, where owned managed objects may be released; False
        ' means finalization, where only base cleanup runs.
        If Disposing Then
            ' Guards against a form whose components container was never created.
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        ' Runs whether Disposing is True or False, so the base form always releases its own
        ' resources.
        MyBase.Dispose(Disposing)
    End Sub
    ''' <summary>
    ''' WithEvents lets Handles clauses bind to these controls, and assigning a new control to a
    ''' field moves those handlers to it.
    ''' </summary>
    Public WithEvents BTN_Editor As System.Windows.Forms.Button
    Public WithEvents BTN_DeleteSummary As System.Windows.Forms.Button
    Public WithEvents BTN_Clear As System.Windows.Forms.Button
    Public WithEvents LST_Summary As AFTListBox
    Public WithEvents LBL_Diameter_Feet As System.Windows.Forms.Label
    Public WithEvents LBL_PipeSpec As System.Windows.Forms.Label
    Public WithEvents LBL_PipeName As System.Windows.Forms.Label
    Public WithEvents LBL_PipeNumber As System.Windows.Forms.Label
    Public WithEvents LBL_PipeSpecHeader As System.Windows.Forms.Label
    Public WithEvents LBL_PipeNameHeader As System.Windows.Forms.Label
    Public WithEvents LBL_PipeNumberHeader As System.Windows.Forms.Label
    Public WithEvents LBL_BaseArea As System.Windows.Forms.Label
    Public WithEvents LBL_PipeDiameter As System.Windows.Forms.Label
    Public WithEvents LBL_PipeDiameterHeader As System.Windows.Forms.Label
    Public WithEvents LBL_BaseAreaCaption As System.Windows.Forms.Label
    Public WithEvents FRA_PipeInfo As System.Windows.Forms.GroupBox
    Public WithEvents TXT_AdditionalLoss As System.Windows.Forms.TextBox
    Public WithEvents LBL_ComponentTitle_Summary As System.Windows.Forms.Label
    Public WithEvents LBL_KTitle_Summary As System.Windows.Forms.Label
    Public WithEvents LBL_QuantityTitle_Summary As System.Windows.Forms.Label
    Public WithEvents LBL_TotalLossFactor As System.Windows.Forms.Label
    Public WithEvents LBL_LossHeader As System.Windows.Forms.Label
    Public WithEvents LBL_TotalHeader As System.Windows.Forms.Label
    Public WithEvents _FRM_TabFolder_0 As System.Windows.Forms.Panel
    ''' <summary>
    ''' The _Summary, _Bends and _Valves suffixes group these fields by the docking tab page whose
    ''' fields they follow.
    ''' </summary>
    Public WithEvents TAB_Summary As C1.Win.C1Command.C1DockingTabPage
    Public WithEvents OPT_GridCollapseAll_Bends As System.Windows.Forms.RadioButton
    Public WithEvents OPT_GridShowAll_Bends As System.Windows.Forms.RadioButton
    Public WithEvents OPT_GridCollapseToUsed_Bends As System.Windows.Forms.RadioButton
    Public WithEvents CHK_Bend_Crane As System.Windows.Forms.CheckBox
    Public WithEvents CHK_Bend_User As System.Windows.Forms.CheckBox
    Public WithEvents FRM_Source_Bends As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Typed as the Classic wrapper from the imported C1FlexGrid.Classic namespace, unlike the tab
    ''' pages, which use C1Command types.
    ''' </summary>
    Public WithEvents GRD_AddLoss_Bends As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Public WithEvents LBL_LossK_Bends As System.Windows.Forms.Label
    Public WithEvents LBL_ItemLoss_Bends As System.Windows.Forms.Label
    Public WithEvents LBL_ItemLossHeader_Bends As System.Windows.Forms.Label
    Public WithEvents LBL_ItemInfo_Bends As System.Windows.Forms.Label
    Public WithEvents IMG_Component_Bends As System.Windows.Forms.PictureBox
    Public WithEvents LBL_TitleTotalK_Bends As System.Windows.Forms.Label
    Public WithEvents LBL_TotalK_Bends As System.Windows.Forms.Label
    Public WithEvents _FRM_TabFolder_1 As System.Windows.Forms.Panel
    Public WithEvents TAB_Bends As C1.Win.C1Command.C1DockingTabPage
    Public WithEvents OPT_GridCollapseAll_Valves As System.Windows.Forms.RadioButton
    Public WithEvents OPT_GridShowAll_Valves As System.Windows.Forms.RadioButton
    Public WithEvents OPT_GridCollapseToUsed_Valves As System.Windows.Forms.RadioButton
    Public WithEvents CHK_Valve_User As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Uses the AFTComboBox type rather than a standard WinForms ComboBox, as LST_Summary uses
    ''' AFTListBox.
    ''' </summary>
    Public WithEvents CMB_ValveTypes As AFTComboBox
    Public WithEvents CHK_Valve_Miller As System.Windows.Forms.CheckBox
    Public WithEvents CHK_Valve_Idelchik As System.Windows.Forms.CheckBox
    Public WithEvents CHK_Valve_Crane As System.Windows.Forms.CheckBox
    Public WithEvents LBL_ValveTypeTitle As System.Windows.Forms.Label
    Public WithEvents FRM_Source_Valves As System.Windows.Forms.GroupBox
    Public WithEvents GRD_AddLoss_Valves As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Public WithEvents LBL_LossK_Valves As System.Windows.Forms.Label
    Public WithEvents LBL_ItemInfo_Valves As System.Windows.Forms.Label
    Public WithEvents LBL_ItemLossHeader_Valves As System.Windows.Forms.Label
#End Region
End Class
