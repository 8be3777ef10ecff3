Imports AFT
Partial Friend Class PumpSuggestForm
    Inherits System.Windows.Forms.Form

    Private Enum PumpSortEnum
        PumpSortPressure
        PumpSortBEP
        PumpSortAlphabet
    End Enum

    Public Enum InternetDBEnum
        InternetDBNone
        InternetDBIntelliquip

        InternetDBMax = InternetDBIntelliquip
    End Enum

    Private Enum dbmSourceDBType
        dbmSourceAvailable
        dbmSourceAllConnected
        dbmSourceUser
        dbmSourceOtherExt
        dbmSourceAllAvailable
        dbmSourceInternet
    End Enum

    ''' <summary>
    ''' Opens the pump graph for the selected grid row, sending the operating point in the unit
    ''' basis picked from the menu.
    ''' </summary>
    Private Sub cmFlow_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles cmFlow.ItemClicked
        Dim Row As Integer

        'NOTE because of the way the grouped column works in the c1flexgrid the actual 
        'column can be defferent from the visual column
        With GRD_Pumps
            ' RowData holds this pump's index into ValidDBPumps, so grouping or sorting the grid
            ' does not change which pump is opened.
            Row = .RowData(.Row)
        End With

        ' The graph form is shown first and its values are set afterwards; ShowForm is called only
        ' after every value has been assigned.
        PumpGraphForm.Show()
        PumpGraphForm.FormJctObj = ValidDBPumps(Row)
        ' TempPump is indexed by the pump's IconRotation, not by Row.
        PumpGraphForm.LocalCustomJctObj = TempPump(ValidDBPumps(Row).IconRotation)
        'pass the operating conditions from this form to the display form
        PumpGraphForm.OperatingDensity = OperatingDensity

        Select Case e.ClickedItem.Name
            Case mVolFlow.Name
                PumpGraphForm.ParameterSource = GlobalMod.DBMParameterSourceEnum.dbmUser
                PumpGraphForm.OperatingFlow = OperatingFlowCFS * UNITS.Convert_From_CFS(ParameterData.PreferredUnits(UnitData.igUnitFlow))
                PumpGraphForm.OperatingFlowType = GlobalMod.FlowTypeEnum.FlowVolumetric
                PumpGraphForm.OperatingPressure = UNITS.ConvertPressure(OperatingPressurePSID, "psid", ParameterData.PreferredUnits(UnitData.igUnitPressure), -1)

            Case mMassFlow.Name
                PumpGraphForm.ParameterSource = GlobalMod.DBMParameterSourceEnum.dbmUser
                ' Density times cfs is treated as lbm/s, so OperatingDensity must be in lbm/ft3.
                ' For example, 62.4 lbm/ft3 x 2 cfs = 124.8 lbm/s before conversion.
                PumpGraphForm.OperatingFlow = OperatingDensity * _
                OperatingFlowCFS * _
                UNITS.Convert_from_lbm_s(ParameterData.PreferredUnits(UnitData.igUnitMassFlow))
                PumpGraphForm.OperatingFlowType = GlobalMod.FlowTypeEnum.FlowMass
                PumpGraphForm.OperatingPressure = UNITS.ConvertPressure(OperatingPressurePSID, "psid", ParameterData.PreferredUnits(UnitData.igUnitPressure), -1)

            ' Uses the pump's own flow and pressure units instead of the preferred units.
            Case mInUnits.Name
                PumpGraphForm.ParameterSource = GlobalMod.DBMParameterSourceEnum.dbmJctDBM
                PumpGraphForm.OperatingFlowType = ValidDBPumps(Row).JPump.FlowType

                'There is linear relationship between MassFlow and VolFlow
                'Mass Flow = constant * density * Volumn Flow
                'where constant is depend on Density and Volumn Flow unit only, and
                'does not depend on operating condition

                'Create Object to Calculate  Mass Flow and Vol Flow test point for use later
                'when ask to pump curve for current operating density and
                ' if calculate the constant before too. (Mass Flow Value)
                'The constant did not change with different operating condition

                'If plot in Mass Flow then find constant at current
                'operating condition. Multiply by Current Density.
                If ValidDBPumps(Row).JPump.FlowType = FlowTypeEnum.FlowVolumetric Then
                    PumpGraphForm.OperatingFlow = OperatingFlowCFS * UNITS.Convert_From_CFS(ValidDBPumps(Row).JPump.FlowUnits)
                ElseIf ValidDBPumps(Row).JPump.FlowType = FlowTypeEnum.FlowMass Then
                    ' If FlowType is neither volumetric nor mass, OperatingFlow is not assigned
                    ' here.
                    PumpGraphForm.OperatingFlow = OperatingDensity * _
                    OperatingFlowCFS * _
                    UNITS.Convert_from_lbm_s(ValidDBPumps(Row).JPump.FlowUnits)
                End If

                PumpGraphForm.OperatingPressure = UNITS.ConvertPressure(OperatingPressurePSID, "psid", ValidDBPumps(Row).JPump.PressureUnits, -1)
        End Select

        PumpGraphForm.ShowForm()

    End Sub

    Private Sub cmFlow_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmFlow.Opening

    End Sub

End Class
