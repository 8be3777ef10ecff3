' Declares the fields of a Windows Forms window for suggesting pumps. It holds the form's
' controls: buttons, two combo boxes, check boxes and text boxes grouped by head, BEP and NPSH,
' three source-database radio buttons, a flow context menu and a timer. It also holds the form's
' private working state and public operating values. The constructor runs InitializeComponent, and
' Dispose releases the components container before the base form tears down. Option Strict Off
' allows late binding and implicit narrowing conversions throughout the class.
#Region "MODULES"
Option Strict Off
Option Explicit On
#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Friend Class PumpSuggestForm
	Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' ToolTip1 lacks WithEvents, so no Handles clause can bind to its events, unlike the controls
    ''' that follow.
    ''' </summary>
    Public ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' WithEvents lets a method in this class attach to the timer's Tick event through a Handles
    ''' clause; reassigning the field moves that handler to the new object.
    ''' </summary>
    Public WithEvents TIM_ButtonFlash As System.Windows.Forms.Timer
    Public WithEvents BTN_ApplyPumpData As System.Windows.Forms.Button
    Public WithEvents BTN_ShowPump As System.Windows.Forms.Button
    Public WithEvents BTN_File As System.Windows.Forms.Button
    Public WithEvents BTN_Copy As System.Windows.Forms.Button
    Public WithEvents CMB_BasisPump As CodeBase.AFTComboBox
    Public WithEvents LBL_OperatingFlow As System.Windows.Forms.Label
    Public WithEvents LBL_OperatingFlowHeader As System.Windows.Forms.Label
    Public WithEvents LBL_OperatingNPSHA As System.Windows.Forms.Label
    Public WithEvents LBL_OperatingHead As System.Windows.Forms.Label
    Public WithEvents LBL_OperatingNPSHAHeader As System.Windows.Forms.Label
    Public WithEvents LBL_OperatingHeadHeader As System.Windows.Forms.Label
    Public WithEvents FRM_Pump As System.Windows.Forms.GroupBox
    Public WithEvents BTN_Search As System.Windows.Forms.Button
    Public WithEvents CHK_BEP As System.Windows.Forms.CheckBox
    Public WithEvents CHK_NPSH As System.Windows.Forms.CheckBox
    Public WithEvents TXT_NPSHLow As System.Windows.Forms.TextBox
    Public WithEvents LBL_NPSHLow As System.Windows.Forms.Label
    Public WithEvents FRM_NPSH As System.Windows.Forms.GroupBox
    Public WithEvents TXT_BEPHigh As System.Windows.Forms.TextBox
    Public WithEvents TXT_BEPLow As System.Windows.Forms.TextBox
    Public WithEvents LBL_BEPHigh As System.Windows.Forms.Label
    Public WithEvents LBL_BEPLow As System.Windows.Forms.Label
    Public WithEvents FRM_BEP As System.Windows.Forms.GroupBox
    Public WithEvents TXT_HeadLow As System.Windows.Forms.TextBox
    Public WithEvents TXT_HeadHigh As System.Windows.Forms.TextBox
    Public WithEvents LBL_HeadLow As System.Windows.Forms.Label
    Public WithEvents LBL_HeadHigh As System.Windows.Forms.Label
    Public WithEvents FRM_Head As System.Windows.Forms.GroupBox
    Public WithEvents BTN_Default As System.Windows.Forms.Button
    Public WithEvents FRM_Criteria As System.Windows.Forms.GroupBox
    Public WithEvents BTN_Help As System.Windows.Forms.Button
    Public WithEvents BTN_Close As System.Windows.Forms.Button
    Public WithEvents CMB_InternetDatabase As CodeBase.AFTComboBox
    Public WithEvents OPT_SourceDBType_Internet As System.Windows.Forms.RadioButton
    Public WithEvents OPT_SourceDBType_AllAvailable As System.Windows.Forms.RadioButton
    Public WithEvents OPT_SourceDBType_AllConnected As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' These menu fields are Friend rather than Public, so only code in the same assembly can reach
    ''' them, while the Public controls above are open to any caller.
    ''' </summary>
    Friend WithEvents cmFlow As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mVolFlow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mMassFlow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mInUnits As System.Windows.Forms.ToolStripMenuItem

    Private NumDBPumpsWithCurve As Integer
    Private AllDBPumpsWithCurve() As CJctCommon
    Public NumValidDBPumps As Integer
    Private ValidDBPumps() As CJctCommon

    Private NumTempPumps As Integer
    Private TempPump() As CCustomJct

    Private NumEngDBs As Integer
    Private EngDBFilename() As String
    Private EngDBDescription() As String
    Private EngDBSourceType() As CDatabaseObject.dbsourcetypeEnum
    Private SourceDBNum As Integer
    ''' <summary>
    ''' In Visual Basic the single As clause applies to both names, so both fields are typed
    ''' CDatabaseObject.
    ''' </summary>
    Private TempSourceDBObj, TempTargetDBObj As CDatabaseObject

    Private SwitchFlag As Boolean

    ''' <summary>
    ''' These operating values are Public fields, so any code holding the form can read or overwrite
    ''' them directly with no validation.
    ''' </summary>
    Public OperatingHeadFeet As Single
    Public OperatingFlowCFS As Single
    Public OperatingNPSHAFeet As Single
    Public OperatingDensity As Single
    Public OperatingPressurePSID As Single
    Public IQXReturnString As String

    Private HeadCurveName As String
    Private EfficiencyCurveName As String
    Private NPSHCurveName As String

    Private PumpModelHeading As String
    Private PumpImpellerSizeHeading As String
    Private PumpSpeedHeading As String
    Private CurveTypeHeading As String
    Private CurveSectionHeading As String
    Private BeginPointsHeading As String
    Private EndPointsHeading As String
    Private PointDataHeading As String

    Private DefaultIQHeadUnits As String
    Private DefaultIQVolFlowUnits As String
    Private DefaultHeadHigh As Single
    Private DefaultHeadLow As Single
    Private DefaultBEPHigh As Single
    Private DefaultBEPLow As Single
    Private DefaultNPSHLow As Single

    Private LoadFlag As Boolean
    Private SortedPumpIndex() As Integer
    Private ButtonFlashCount As Integer
    Private OriginalDirectory As String

    Private InternetDatabaseSelection As InternetDBEnum
    Private RecentDatabase As Integer

    ''' <summary>
    ''' Visual Basic requires MyBase.New to be the first statement, so the Form base is fully built
    ''' before InitializeComponent runs.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Disposing is True only on an explicit Dispose call, so the components container is released
    ''' then and skipped during finalization; the Nothing check avoids a null reference when no
    ''' components were created. MyBase.Dispose runs in every case, so the base form's resources are
    ''' released even when components is Nothing.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub
End Class
