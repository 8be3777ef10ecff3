''' <summary>
''' The main window's workspace tools: the custom zoom dialog and renumbering.
''' </summary>
Partial Public Class MDI_Form

    ''' <summary>
    ''' Opens the Custom Zoom dialog for the Workspace (SourceFormFlag 1) or the Visual Report (5).
    ''' </summary>
    Friend Sub ShowZoomDialog(ByVal SourceFormFlag As Integer)
        Dim Dialog As New ZoomForm
        Dialog.SourceFormFlag = SourceFormFlag
        Dialog.LBL_ActiveForm.Text = CStr(SourceFormFlag)
        Dialog.ShowDialog(Me)
        Dialog.Dispose()
    End Sub

    ''' <summary>
    ''' Starts (True) or ends (False) renumbering: the renumber tool is shown beside the Workspace,
    ''' whose clicks then renumber objects. Closing the tool ends renumbering too. Demo option 3
    ''' keeps the example models unmodified, so it does not start.
    ''' </summary>
    Friend Sub SetForRenumber(ByVal Renumber As Boolean)
        Dim Tool As WrkspaceRenumberUC = FORMWorkspace.RenumberTool
        If Renumber Then
            If DemoType = 3 Then
                MsgBox("Demo Option 3 runs the example models only, and only as they are shipped (not modified).", MsgBoxStyle.Information, AFTAppName)
                Exit Sub
            End If
            If Tool Is Nothing Then
                Tool = New WrkspaceRenumberUC
                Tool.TXT_NextNumber.Text = "1"
                Tool.TXT_RenumberIncrement.Text = "1"
                Tool.OPT_ObjectRenumber_JctOnly.Checked = True
                Tool.OPT_RenumberConflict_Automatic.Checked = True
                Tool.FormBorderStyle = FormBorderStyle.FixedToolWindow
                Tool.StartPosition = FormStartPosition.Manual
                Tool.Location = New Point(Math.Max(0, Right - Tool.Width - 20), Top + 80)
                AddHandler Tool.FormClosed,
                    Sub()
                        If FORMWorkspace.RenumberTool Is Tool Then
                            FORMWorkspace.RenumberTool = Nothing
                            FORMWorkspace.Cursor = Cursors.Default
                        End If
                    End Sub
                FORMWorkspace.RenumberTool = Tool
                Tool.Show(Me)
            End If
            SetActiveForm(FORMWorkspace)
            FORMWorkspace.Cursor = Cursors.Cross
        Else
            FORMWorkspace.RenumberTool = Nothing
            FORMWorkspace.Cursor = Cursors.Default
            If Tool IsNot Nothing Then Tool.Close()
        End If
    End Sub

End Class
