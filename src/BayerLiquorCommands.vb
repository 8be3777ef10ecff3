''' <summary>
''' The fluid command for Bayer liquors: the user picks a custom liquor to edit, or enters a new
''' one, in BayerLiquorEditForm; on OK the liquor is kept among the program's custom fluids
''' (FLUID.CustomFluids).
''' </summary>
Friend Module BayerLiquorCommands

    ''' <summary>
    ''' Opens BayerLiquorEditForm for Liquor (a new liquor when Nothing). On OK the boxes go into
    ''' the liquor, a new one is added to the custom fluids, and the liquor is returned; on Cancel
    ''' Nothing.
    ''' </summary>
    Friend Function EditBayerLiquor(ByVal Liquor As CFluid) As CFluid
        Using Frm As New BayerLiquorEditForm
            If Liquor Is Nothing Then Frm.ShowNewFluid() Else Frm.ShowEditFluid(Liquor)
            Frm.StartPosition = FormStartPosition.Manual
            If Frm.ShowDialog() <> DialogResult.OK Then Return Nothing

            If Liquor Is Nothing Then
                Liquor = New CFluid With {.FluidType = FluidTypeEnum.FluidTypeLiquid}
                CustomFluids.Add(Liquor)
            End If
            With Liquor
                .FluidName = Trim(Frm.TXT_FluidName.Text)
                .BayerTA = CSingle(Frm.TXT_BayerTA.Text)
                .BayerTC = CSingle(Frm.TXT_BayerTC.Text)
                .BayerA = CSingle(Frm.TXT_BayerA.Text)
                .BayerCl = CSingle(Frm.TXT_BayerCl.Text)
                .BayerSO4 = CSingle(Frm.TXT_BayerSO4.Text)
                .BayerTOC = CSingle(Frm.TXT_BayerTOC.Text)
            End With
            Return Liquor
        End Using
    End Function

    ''' <summary>
    ''' The menu command: with no custom liquors yet it opens the form for a new one; otherwise a
    ''' list of them to edit one (double click or Edit) or add a new one.
    ''' </summary>
    Friend Sub ShowBayerLiquorCommand()
        If CustomFluids.Count = 0 Then
            EditBayerLiquor(Nothing)
            Exit Sub
        End If

        Using Chooser As New Form With {.Text = "Bayer Liquors", .FormBorderStyle = FormBorderStyle.FixedDialog,
                                        .MaximizeBox = False, .MinimizeBox = False, .ShowInTaskbar = False,
                                        .StartPosition = FormStartPosition.CenterScreen, .ClientSize = New Size(300, 230)}
            Dim List As New ListBox With {.Location = New Point(10, 10), .Size = New Size(185, 210)}
            Dim BtnNew As New Button With {.Text = "&New...", .Location = New Point(205, 10), .Size = New Size(85, 23)}
            Dim BtnEdit As New Button With {.Text = "&Edit...", .Location = New Point(205, 40), .Size = New Size(85, 23)}
            Dim BtnClose As New Button With {.Text = "&Close", .Location = New Point(205, 197), .Size = New Size(85, 23), .DialogResult = DialogResult.Cancel}
            Dim FillList = Sub()
                               List.Items.Clear()
                               For Each F As CFluid In CustomFluids
                                   List.Items.Add(F.FluidName)
                               Next
                               If List.Items.Count > 0 Then List.SelectedIndex = 0
                           End Sub
            Dim EditSelected = Sub()
                                   If List.SelectedIndex >= 0 AndAlso EditBayerLiquor(CustomFluids(List.SelectedIndex)) IsNot Nothing Then FillList()
                               End Sub
            AddHandler BtnNew.Click, Sub()
                                         If EditBayerLiquor(Nothing) IsNot Nothing Then FillList() : List.SelectedIndex = List.Items.Count - 1
                                     End Sub
            AddHandler BtnEdit.Click, Sub() EditSelected()
            AddHandler List.DoubleClick, Sub() EditSelected()
            Chooser.Controls.AddRange(New Control() {List, BtnNew, BtnEdit, BtnClose})
            Chooser.CancelButton = BtnClose
            FillList()
            SetFonts(Chooser)
            Chooser.ShowDialog()
        End Using
    End Sub

End Module
