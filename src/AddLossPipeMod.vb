''' <summary>
''' Pipe fittings and losses: the command that edits a pipe's losses in AddLossPipeForm, the K of
''' an area change, and the favourite loss items kept in the INI file.
''' </summary>
Public Module AddLossPipeMod

    Private Const FavoritesSection As String = "Fittings And Losses Favorites"

    ''' <summary>
    ''' Opens the pipe fittings and losses window for pipe PipeObj(PipeIndex); OK stores the losses
    ''' chosen in the pipe's loss data string.
    ''' </summary>
    Friend Sub EditPipeFittingsAndLosses(ByVal PipeIndex As Integer)
        Dim Pipe As CPipe = PipeObj(PipeIndex)
        Using Form As New AddLossPipeForm
            Form.PipeDiameter = CSng(Pipe.IDFeet(diaChangeEnum.diaSolver))
            Form.LossDataString = Pipe.PipeLossString
            Form.Text = "Pipe Fittings & Losses - Pipe " & Pipe.NumberAndName(False, 1, True)
            Form.LBL_PipeNumber.Text = ToSTR(Pipe.Number)
            Form.LBL_PipeName.Text = Pipe.Name
            Form.LBL_PipeSpec.Text = Trim(Pipe.Material & " " & Pipe.Size & " " & Pipe.MaterialType)
            Form.LBL_PipeDiameter.Text = Format(Pipe.IDFeet(diaChangeEnum.diaSolver) * 12, "0.000") & " in"
            Form.LBL_Diameter_Feet.Text = Format(Pipe.IDFeet(diaChangeEnum.diaSolver), "0.0000") & " feet"
            Form.LBL_BaseArea.Text = Format(Pipe.Area(diaChangeEnum.diaSolver) * 144, "0.000") & " in2"
            Form.SetInitialInfo()
            If Form.ShowDialog() = DialogResult.OK Then
                Dim LossString As String = Form.BuildLossDataString()
                If LossString <> Pipe.PipeLossString Then ModelSavedFlag = False
                Pipe.PipeLossString = LossString
            End If
        End Using
    End Sub

    ''' <summary>
    ''' K of an area change on the larger area's velocity (see CPipe.AreaChangeK): ChangeType 1 to
    ''' 4, Angle in degrees (outside 1 to 179: abrupt), AreaRatio the ratio of the areas.
    ''' </summary>
    Public Function Calc_PipeAreaChange_K(ByVal ChangeType As Integer, ByVal Angle As Integer, ByVal AreaRatio As Single) As Single
        Return CSng(CPipe.AreaChangeK(ChangeType, Angle, AreaRatio))
    End Function

    ''' <summary>Writes the IDs of the favourite loss items to the INI file.</summary>
    Public Sub Write_INI_FittingAndLossesFavorites()
        Dim IDs As String = String.Join(",", COMPDATA.AddLossMgr.AllItems.Where(Function(i) i.IsFavorite).Select(Function(i) CStr(i.ID)))
        Delete_INI_Section(FavoritesSection)
        Dim Lines As New List(Of String)
        If FileExists(INI_FileName) Then Lines.AddRange(IO.File.ReadAllLines(INI_FileName))
        Lines.Add("[" & FavoritesSection & "]")
        Lines.Add("Favorites=" & IDs)
        IO.File.WriteAllLines(INI_FileName, Lines)
    End Sub

    ''' <summary>Marks the loss items the INI file lists as favourites, and only those (Source is not used).</summary>
    Public Sub Read_INI_FittingAndLossesFavorites(ByVal Source As Integer)
        For Each Item As CAddLoss In COMPDATA.AddLossMgr.AllItems
            Item.IsFavorite = FavoriteIDsInINI.Contains(CStr(Item.ID))
        Next
    End Sub

    ''' <summary>The IDs of the favourite loss items the INI file lists.</summary>
    Friend Function FavoriteIDsInINI() As String()
        Return GetINIValue(FavoritesSection, "Favorites", "").Split(","c)
    End Function

End Module
