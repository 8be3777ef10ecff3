Namespace My.Resources

    ''' <summary>The program's images and icons (blank placeholders), from Resources.resx.</summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager
        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("CodeBase.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property AFT_Arrow_64x64_ico() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("AFT_Arrow_64x64_ico", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property AFT_Arrow_SplashScreen() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AFT_Arrow_SplashScreen", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property AFT_Fathom_SplashScreen() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AFT_Fathom_SplashScreen", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property AFT_Header_Arrow_Demo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AFT_Header_Arrow_Demo", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property AddLoss_AreaChange00() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AddLoss_AreaChange00", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property AddLoss_AreaChange01() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AddLoss_AreaChange01", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property AddLoss_AreaChange02() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AddLoss_AreaChange02", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property AddLoss_AreaChange03() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AddLoss_AreaChange03", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ArrowDown() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ArrowDown", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property COSTDB_DependentDesign() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("COSTDB_DependentDesign", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property COSTDB_LinkBasis() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("COSTDB_LinkBasis", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property COSTDB_LinkError() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("COSTDB_LinkError", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property COSTDB_LinkedPipe() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("COSTDB_LinkedPipe", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property COSTDB_Pipe() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("COSTDB_Pipe", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SaveAs() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SaveAs", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property aft16_Delete() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("aft16_Delete", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property aft16_Label_Rename() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("aft16_Label_Rename", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property aft16_db_add() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("aft16_db_add", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property aft16_db_cancel_2() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("aft16_db_cancel_2", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property aft16_downarrowyellow() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("aft16_downarrowyellow", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property aft16_load2() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("aft16_load2", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property aft16_warning_blueCircle() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("aft16_warning_blueCircle", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property aft16_warning_blueTriangle() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("aft16_warning_blueTriangle", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property aft16_warning_redTriangle() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("aft16_warning_redTriangle", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_BENDS_MITRE() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_BENDS_MITRE", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_BENDS_SMOOTH() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_BENDS_SMOOTH", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_BENDS_STANDARD() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_BENDS_STANDARD", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_CHKVALVE_LIFT() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_CHKVALVE_LIFT", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_CHKVALVE_STOPCHK() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_CHKVALVE_STOPCHK", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_CHKVALVE_SWING() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_CHKVALVE_SWING", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_CHKVALVE_TILTINGDISC() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_CHKVALVE_TILTINGDISC", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_ENTRANCE() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_ENTRANCE", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_EXIT() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_EXIT", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_ORIFICE_LONG() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_ORIFICE_LONG", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_ORIFICE_SHORT() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_ORIFICE_SHORT", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_OTHER_BRANCHTEE() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_OTHER_BRANCHTEE", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_OTHER_FLOMETER_DALLTUBE() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_OTHER_FLOMETER_DALLTUBE", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_OTHER_FLOMETER_NOZZLE() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_OTHER_FLOMETER_NOZZLE", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_OTHER_FLOMETER_ORIFICE() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_OTHER_FLOMETER_ORIFICE", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_OTHER_FLOMETER_VENTURI() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_OTHER_FLOMETER_VENTURI", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_OTHER_HONEYCOMB() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_OTHER_HONEYCOMB", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_OTHER_SCREEN() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_OTHER_SCREEN", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_OTHER_THRUTEE() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_OTHER_THRUTEE", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_VALVE_ANGLE() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_VALVE_ANGLE", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_VALVE_BALL() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_VALVE_BALL", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_VALVE_BUTTERFLY() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_VALVE_BUTTERFLY", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_VALVE_CYLINDRICAL() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_VALVE_CYLINDRICAL", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_VALVE_GATE() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_VALVE_GATE", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_VALVE_GLOBE() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_VALVE_GLOBE", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_VALVE_PLUG() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_VALVE_PLUG", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_VALVE_POPPET() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_VALVE_POPPET", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fADDLOSS_VALVE_THREEWAY() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fADDLOSS_VALVE_THREEWAY", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property tl_Common_1004_save() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("tl_Common_1004_save", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property
    End Module

End Namespace
